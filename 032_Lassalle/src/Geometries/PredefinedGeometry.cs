/*
 * Builds the GDI+ outlines for flowchart node shapes and for the decorations drawn at link ends,
 * and fills in default orientation and arrow properties on nodes and links. GetNodePath draws each
 * NodeShapeStyle into the unit square (0,0,1,1). It does this inline, through a Make…Path helper,
 * or from the vertex list returned by GetPolyPoint, and then rotates the result about the centre
 * of its bounds for the requested ShapeOrientation. GetLinkArrowStyle passes a LinkArrowStyle to
 * one of the Get…Path builders, each drawing in a box w wide and h high, a few then shifted by a
 * quarter of w or h. The class keeps no mutable state, and each call returns a newly created
 * GraphicsPath.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using Lassalle.Flow;

namespace Lassalle.Geometries
{
	public static class PredefinedGeometry
	{
		const float	COS_15 = 0.966f;
		const float	SIN_15 = 0.259f;
		
		/// <summary>
		/// Approximately cos and sin of 45 degrees; SummingJunction scales the radius by them so
		/// its diagonal strokes end on the circle.
		/// </summary>
		const float	COS_45 = 0.707f;
		const float	SIN_45 = 0.707f;
		
		const float	COS_30 = 0.866f;
		const float	SIN_30 = 0.5f;
		
		/// <summary>
		/// Convenience overload that passes so_0, so the orientation switch in the full overload
		/// leaves the path unrotated.
		/// </summary>
		public static GraphicsPath	GetNodePath(NodeShapeStyle shapeStyle)
		{
			return PredefinedGeometry.GetNodePath(shapeStyle, ShapeOrientation.so_0);
		}
		
		/// <summary>
		/// Sets Orientation only when its Value is null, so an orientation already on the node is
		/// kept; the default so_0 means no rotation in GetNodePath.
		/// </summary>
		public static void DefaultShapeStyleEnum( Node node)
		{
			if (node.Properties["Orientation"].Value == null)
				node.Properties["Orientation"].Value = ShapeOrientation.so_0;
		}
		
		/// <summary>
		/// Gives the destination, origin and middle arrow positions each a head, size, angle and
		/// filled flag, writing only properties whose Value is null. The destination head defaults
		/// to LinkArrowStyle.Arrow, while the origin and middle heads get the string "None" rather
		/// than an enum value, so readers of these heads see both kinds of value. Sizes default to
		/// Medium, angles to deg15 and filled to false.
		/// </summary>
		public static void DefaultModLinkArrow( Link link)
		{
			if (link.Properties["ArrowDstHead"].Value == null)
				link.Properties["ArrowDstHead"].Value = LinkArrowStyle.Arrow;
			if (link.Properties["ArrowDstSize"].Value == null)
				link.Properties["ArrowDstSize"].Value = ArrowSize.Medium;
			if (link.Properties["ArrowDstAngle"].Value == null)
				link.Properties["ArrowDstAngle"].Value = ArrowAngle.deg15;
			if (link.Properties["ArrowDstFilled"].Value == null)
				link.Properties["ArrowDstFilled"].Value = false;
				
			if (link.Properties["ArrowOrgHead"].Value == null)
				link.Properties["ArrowOrgHead"].Value = "None";
			if (link.Properties["ArrowOrgSize"].Value == null)
				link.Properties["ArrowOrgSize"].Value = ArrowSize.Medium;
			if (link.Properties["ArrowOrgAngle"].Value == null)
				link.Properties["ArrowOrgAngle"].Value = ArrowAngle.deg15;
			if (link.Properties["ArrowOrgFilled"].Value == null)
				link.Properties["ArrowOrgFilled"].Value = false;
				
			
			if (link.Properties["ArrowMidHead"].Value == null)
				link.Properties["ArrowMidHead"].Value = "None";
			if (link.Properties["ArrowMidSize"].Value == null)
				link.Properties["ArrowMidSize"].Value = ArrowSize.Medium;
			if (link.Properties["ArrowMidAngle"].Value == null)
				link.Properties["ArrowMidAngle"].Value = ArrowAngle.deg15;
			if (link.Properties["ArrowMidFilled"].Value == null)
				link.Properties["ArrowMidFilled"].Value = false;
		}
		
		/// <summary>
		/// rc is fixed at the unit square, so every case works in fractions of width and height,
		/// and the size guards in the curved cases always pass here. After the shape switch, the
		/// bounds are anchored at the origin and the path is rotated for shapeOrientation.
		/// </summary>
		public static GraphicsPath	GetNodePath(NodeShapeStyle shapeStyle, ShapeOrientation shapeOrientation)
		{
			GraphicsPath	path = new GraphicsPath();
			
			RectangleF	rc = new RectangleF(0,0,1,1);
			switch (shapeStyle)
			{
				// The four round styles share one ellipse inscribed in the unit square; Or and
				// SummingJunction then draw a cross over it.
				case	NodeShapeStyle.Connector:
				case	NodeShapeStyle.Ellipse:
				case	NodeShapeStyle.Or:
				case	NodeShapeStyle.SummingJunction:
				{
					path.AddEllipse(rc);
					if (shapeStyle == NodeShapeStyle.Or)
					{
						PointF	ptc = PredefinedGeometry.CenterPoint(rc);

						// Or draws the vertical and horizontal diameters; StartFigure keeps them
						// as separate figures so no segment joins the bottom of the first line to
						// the left end of the second.
						path.AddLine(ptc.X, rc.Top, ptc.X, rc.Bottom);
						path.StartFigure();
						path.AddLine(rc.Left, ptc.Y, rc.Right, ptc.Y);
					}
					else
					{
						if (shapeStyle == NodeShapeStyle.SummingJunction)
						{
							PointF	ptc = PredefinedGeometry.CenterPoint(rc);
							// A radius of 0.5 times COS_45 gives dx = dy ≈ 0.354, so the diagonals
							// run from (0.146, 0.146) to (0.854, 0.854) and from (0.854, 0.146) to
							// (0.146, 0.854), meeting the circle at its 45-degree points.
							float	dx = rc.Width/2 * PredefinedGeometry.COS_45;
							float	dy = rc.Height/2 * PredefinedGeometry.SIN_45;

							path.AddLine(ptc.X-dx, ptc.Y-dy, ptc.X+dx, ptc.Y+dy);
							path.StartFigure();
							path.AddLine(ptc.X+dx, ptc.Y-dy, ptc.X-dx, ptc.Y+dy);
						}
					}
					break;
				}
				// Square-cornered styles share the unit rectangle; PredefinedProcess adds bars at
				// x = 1/8 and x = 7/8, InternalStorage a vertical bar at x = 1/8 and a horizontal
				// bar at y = 1/8.
				case	NodeShapeStyle.InternalStorage:
				case	NodeShapeStyle.PredefinedProcess:
				case	NodeShapeStyle.Process:
				case	NodeShapeStyle.Rectangle:
				{
					path.AddRectangle(rc);
					if (shapeStyle == NodeShapeStyle.PredefinedProcess)
					{
						path.AddLine	(rc.Left + rc.Width / 8.0f,
										 rc.Top,
										 rc.Left + rc.Width / 8.0f, 
										 rc.Bottom);
						path.StartFigure();
						path.AddLine(	rc.Right - rc.Width / 8.0f, 
										rc.Top,
										rc.Right - rc.Width / 8.0f, 
										rc.Bottom);
					}
					else
					{
						if (shapeStyle == NodeShapeStyle.InternalStorage)
						{
							path.AddLine	(rc.Left + rc.Width / 8.0f,
											 rc.Top,
											 rc.Left + rc.Width / 8.0f, 
											 rc.Bottom);
							path.StartFigure();
							path.AddLine(	rc.Left, 
											rc.Top + rc.Height / 8.0f,
											rc.Right, 
											rc.Top + rc.Height / 8.0f);
						}
					}
					break;
				}
				case	NodeShapeStyle.MultiDocument:
				{
					PredefinedGeometry.MakeMultiDocumentPath(path, rc);
					break;
				}
				case	NodeShapeStyle.Document:
				{
					PredefinedGeometry.MakeDocumentPath(path, rc);
					break;
				}
				case	NodeShapeStyle.PunchedTape:
				{
					PredefinedGeometry.MakePunchedTapePath(path, rc);
					break;
				}
				case	NodeShapeStyle.Delay:
				{
					// Delay has a flat left half and a rounded right half. The lines run from
					// bottom-middle to bottom-left, up the left side and across to top-middle. The
					// full-size ellipse arc then starts at 270 degrees (0.5, 0) and sweeps 180
					// round the right edge to (0.5, 1), where the outline began.
					if (rc.Width > 0 && rc.Height > 0)
					{
						path.AddLine	(rc.Left + rc.Width/2, 
							rc.Bottom, 
							rc.Left, 
							rc.Bottom);
						path.AddLine	(rc.Left, 
							rc.Bottom, 
							rc.Left, 
							rc.Top);
						path.AddLine	(rc.Left, 
							rc.Top, 
							rc.Left + rc.Width/2, 
							rc.Top);
						path.AddArc		(rc.Left, 
							rc.Top, 
							rc.Width, 
							rc.Height, 
							270, 180);
					}
					break;
				}
				case	NodeShapeStyle.Termination:
				{
					// Each arc uses a half-width ellipse: the right one sweeps from its top (-90)
					// round the right side, the left one from its bottom (90) round the left side.
					// GraphicsPath joins the arc ends with a bottom segment from x 0.75 to 0.25,
					// and CloseFigure adds the matching top segment, giving a stadium outline.
					if (rc.Width > 0 && rc.Height > 0)
					{
						path.AddArc(	rc.Left + rc.Width / 2,
							rc.Top,
							rc.Width / 2,
							rc.Height,
							-90,
							180);
						path.AddArc(	rc.Left,
							rc.Top,
							rc.Width / 2,
							rc.Height,
							90,
							180);
						path.CloseFigure();
					}
					break;
				}
				case	NodeShapeStyle.MagneticDisk:
				{
					if (rc.Width > 0 && rc.Height > 0)
					{
						// MagneticDisk is a vertical cylinder with end ellipses h/4 tall. The
						// outline runs down the right side, along the lower half of the bottom
						// ellipse, up the left side and over the upper half of the top ellipse.
						// The last arc retraces the lower half of the top ellipse as the visible
						// rim. Winding fill keeps the area enclosed twice by that rim loop filled
						// instead of cutting it out.
						path.FillMode = FillMode.Winding;
						path.AddLine(rc.Right, rc.Top + rc.Height / 8.0f, 
							rc.Right,  rc.Bottom - rc.Height / 4.0f);
						path.AddArc(rc.Left, rc.Bottom - rc.Height / 4.0f,
							rc.Width, rc.Height / 4.0f, 0, 180);
						path.AddLine(rc.Left, rc.Bottom - rc.Height / 4.0f, 
							rc.Left, rc.Top + rc.Height / 8.0f );
						path.AddArc(rc.Left, rc.Top,
							rc.Width, rc.Height / 4.0f, 180, 180);
						path.AddArc(rc.Left, rc.Top,
							rc.Width, rc.Height / 4.0f, 0, 180);
					}
					break;
				}
				case	NodeShapeStyle.DirectAccessStorage:
				{
					if (rc.Width > 0 && rc.Height > 0)
					{
						// DirectAccessStorage is the same cylinder lying on its side with ends w/4
						// wide: top edge, outer half of the right end, bottom edge, outer half of
						// the left end, then the inner half of the left end as its visible face.
						// Winding fill again keeps the doubly enclosed area filled.
						path.FillMode = FillMode.Winding;
						path.AddLine(rc.Left + rc.Width / 8.0f, rc.Top, 
							rc.Right -  rc.Width / 4.0f, rc.Top);
						path.AddArc(rc.Right - rc.Width / 4.0f, rc.Top,
							rc.Width / 4.0f, rc.Height, -90, 180);
						path.AddLine(rc.Right - rc.Width / 4.0f, rc.Bottom, 
							rc.Left + rc.Width / 8.0f, rc.Bottom);
						path.AddArc(rc.Left, rc.Top,
							rc.Width / 4.0f, rc.Height, 90, 180);
						path.AddArc(rc.Left, rc.Top,
							rc.Width / 4.0f, rc.Height, -90, 180);
					}
					break;
				}
				case	NodeShapeStyle.Display:
				{
					if (rc.Width > 0 && rc.Height > 0)
					{
						// Display has a flat bottom, two slanted edges meeting at the left
						// midpoint and a top edge. It ends with the right half of a half-width
						// ellipse running from (0.75, 0) to (0.75, 1), which meets the start of
						// the bottom edge.
						path.AddLine(rc.Right - rc.Width / 4.0f, rc.Bottom, 
							rc.Left +  rc.Width / 4.0f, rc.Bottom);
						path.AddLine(rc.Left + rc.Width / 4.0f, rc.Bottom, 
							rc.Left, rc.Top + rc.Height / 2.0f);
						path.AddLine(rc.Left, rc.Top + rc.Height / 2.0f, 
							rc.Left + rc.Width / 4.0f, rc.Top);
						path.AddLine(rc.Left + rc.Width / 4.0f, rc.Top, 
							rc.Right -  rc.Width / 4.0f, rc.Top);
						path.AddArc(rc.Right - rc.Width / 2.0f, rc.Top,
							rc.Width / 2.0f, rc.Height, 270, 180);
					}
					break;
				}
				case	NodeShapeStyle.StoredData:
				{
					if (rc.Width > 0 && rc.Height > 0)
					{
						// StoredData ends with an arc of an ellipse centred on the left edge,
						// swept -180 from 90, so it bows inward to (0.25, 0.5) and ends at (0, 0)
						// instead of bulging out.
						path.AddLine(rc.Left, rc.Top, 
							rc.Right -  rc.Width / 4.0f, rc.Top);
						path.AddArc(rc.Right - rc.Width / 2.0f, rc.Top,
							rc.Width / 2.0f, rc.Height, 270, 180);
						path.AddLine(rc.Right - rc.Width / 4.0f, rc.Bottom,
							rc.Left, rc.Bottom);
						path.AddArc(rc.Left - rc.Width / 4.0f, rc.Top,
							rc.Width / 2.0f, rc.Height, 90, -180);
					}
					break;
				}

			

				case	NodeShapeStyle.OrGate:
				{
					PredefinedGeometry.MakeOrGatePath(path, rc);
					break;
				}

			
				case	NodeShapeStyle.Sort:
				{
					// The Sort diamond from GetPolyPoint has vertices 1 and 3 at (1, 0.5) and (0,
					// 0.5), so the extra line is the horizontal diagonal, added after CloseFigure
					// as its own figure.
					PointF[]	rgPt = PredefinedGeometry.GetPolyPoint(shapeStyle, rc);
					
					path.AddLines(rgPt);
					path.CloseFigure();
					path.AddLine(rgPt[1], rgPt[3]);
					
					break;
				}
				case	NodeShapeStyle.AlternateProcess:
				case	NodeShapeStyle.RoundRect:
				{
					// The rectangle is drawn at 16 by 16 with 2 by 2 corner arcs, then scaled by
					// 1/16 back to the unit square, leaving each corner arc 1/8 of the side. The
					// zero check only guards the division; with rc at 16 it always passes.
					rc.Width *= 16;
					rc.Height *= 16;
					
					// angle= deg15 equals to SizeF( 2, 2)
					PredefinedGeometry.RoundedRectangle(path, rc, new SizeF( 2, 2));
					
					// scaling back to 1.0
					Matrix	scaling = new Matrix();
					
					if (rc.Width != 0 && rc.Height != 0)
						scaling.Scale(1.0f/rc.Width, 1.0f/rc.Height);
					
					path.Transform(scaling);
					
					break;
				}
				case	NodeShapeStyle.Extract:
					case	NodeShapeStyle.Triangle:
				{
					// Base along the bottom, apex at top-middle; CloseFigure draws the left side.
					path.AddLine(rc.Left, rc.Bottom, rc.Right, rc.Bottom);
					path.AddLine(rc.Right, rc.Bottom, rc.Left + rc.Width/2, rc.Top);
					path.CloseFigure();
					break;
				}
				case	NodeShapeStyle.TriangleRectangle:
				{
					// Right triangle with its right angle at bottom-left; CloseFigure draws the
					// hypotenuse from bottom-right to top-left.
					path.AddLine(rc.Left, rc.Top, rc.Left, rc.Bottom);
					path.AddLine(rc.Left, rc.Bottom, rc.Right, rc.Bottom);
					path.CloseFigure();
					break;
				}
				case	NodeShapeStyle.Merge:
				{
					// The Triangle outline flipped, with the base along the top and the apex at
					// bottom-middle.
					path.AddLine(rc.Left, rc.Top, rc.Right, rc.Top);
					path.AddLine(rc.Right, rc.Top, rc.Left + rc.Width/2, rc.Bottom);
					path.CloseFigure();
					break;
				}
				case	NodeShapeStyle.Transport:
				{
					PredefinedGeometry.MakeTransportPath(path, rc);
					break;
				}
				default:
				// Any other style takes its vertices from GetPolyPoint and is closed into a
				// polygon.
				path.AddLines(PredefinedGeometry.GetPolyPoint(shapeStyle, rc));
				path.CloseFigure();
				break;
			}

			RectangleF	rct;
			switch (shapeStyle)
			{
				case	
					NodeShapeStyle.Document:
				case	
					NodeShapeStyle.Hexagon:
				case
					NodeShapeStyle.MultiDocument:
				case
				NodeShapeStyle.OrGate:
				case
				NodeShapeStyle.Pentagon:
				case
				NodeShapeStyle.Preparation:
				case
				NodeShapeStyle.PunchedTape:
				{
					GraphicsPath	pathFlat = (GraphicsPath)path.Clone();
					
					pathFlat.Flatten(new Matrix(), 0.05f);
					rct = pathFlat.GetBounds();
					break;
				}
				default:
				{
					rct = path.GetBounds();
					break;
				}
			}

			//we must import it differently in order to have *real* path at 0,0 (path is drawn on start of axis)
			rct = path.GetBounds();
			// Stretching the rectangle to Right and Bottom and moving it to the origin makes it
			// span from (0,0) to the path's far corner, so rotating about its centre keeps a
			// unit-square shape inside the same square. For bounds (0,0,1,1) the pivot is (0.5,
			// 0.5).
			rct.Width = rct.Right;
			rct.Height = rct.Bottom;
			rct.X = rct.Y = 0;	// le path doit etre cale en 0,0

			Matrix	mtrx = new Matrix();
			// so_0 leaves mtrx as the identity, so the Transform below changes nothing for it.
			switch (shapeOrientation)
			{
				case	ShapeOrientation.so_0:
					break;
				case	ShapeOrientation.so_90:
					// -90 because, when rotating in
					// the .NET Framework, the vertical comes from
					// top to bottom
					mtrx.RotateAt(-90, PredefinedGeometry.CenterPoint(rct));
					break;
				case	ShapeOrientation.so_180:
					mtrx.RotateAt(-180, PredefinedGeometry.CenterPoint(rct));
					break;
				case	ShapeOrientation.so_270:
					mtrx.RotateAt(-270, PredefinedGeometry.CenterPoint(rct));
					break;
			}
			path.Transform(mtrx);

			return path;
		}

		/// <summary>
		/// The front is one cubic Bezier from top-left to bottom-left with both controls at x =
		/// 4/3. At t = 0.5 the curve reaches 0.75 × 4/3 = 1 at y = 0.5, so the tip just touches the
		/// right edge. The back Bezier has both controls at x = 8/15 and bows inward to x = 0.4 at
		/// its midpoint.
		/// </summary>
		private static void	MakeOrGatePath( GraphicsPath path, RectangleF rc)
		{
			// Make all coordinates to be scaled to this rect.
			PointF	lt = new PointF(rc.Left, rc.Top);
			PointF	rt = new PointF(rc.Left + rc.Width + rc.Width / 3.0f, rc.Top);
			PointF	rb = new PointF(rc.Left + rc.Width + rc.Width / 3.0f, rc.Top + rc.Height);
			PointF	lb = new PointF(rc.Left, rc.Top + rc.Height);

			PointF	cb = new PointF(rc.Left + (8.0f * rc.Width / 15.0f), rc.Top + rc.Height - rc.Height / 6.0f);
			PointF	ct = new PointF(rc.Left + (8.0f * rc.Width / 15.0f), rc.Top + rc.Height / 6.0f);
			
			path.AddBezier(lt, rt, rb, lb);
			path.AddBezier(lb, cb, ct, lt);
			path.CloseFigure();
		}

		/// <summary>
		/// The sides and top are lines ending h/16 above the bottom. A Bezier back to the left,
		/// with controls at (0.75, 0.75) and (0.25, 1.125), forms the wavy bottom, rising toward
		/// the right and sagging toward the left.
		/// </summary>
		private static void	MakeDocumentPath( GraphicsPath path, RectangleF rc)
		{
			// Make all coordinates to be scaled to this rect.
			path.AddLine(rc.Left, rc.Bottom - rc.Height / 16.0f, 
				rc.Left, rc.Top);
			path.AddLine(rc.Left, rc.Top, rc.Right, rc.Top);
			path.AddLine(rc.Right, rc.Top, rc.Right, 
				rc.Bottom - rc.Height / 16.0f);
			PointF	p1 = new PointF(rc.Right, rc.Bottom - rc.Height / 16.0f);
			PointF	p2 = new PointF(rc.Right - rc.Width / 4.0f,
				rc.Bottom - rc.Height / 4.0f);
			PointF	p3 = new PointF(rc.Left + rc.Width / 4.0f, 
				rc.Bottom + rc.Height / 8.0f);
			PointF	p4 = new PointF(rc.Left, rc.Bottom - rc.Height / 16.0f);
			path.AddBezier(p1, p2, p3, p4);
			path.CloseFigure();
		}

		/// <summary>
		/// pts[0..11] trace the outer outline of three offset pages, stepping in by w/8 and h/8 at
		/// each back page's corner. pts[11..14] are the start, controls and end of the front page's
		/// wavy bottom. The extra lines draw the inner top and right edges of the front and middle
		/// pages.
		/// </summary>
		private static void	MakeMultiDocumentPath( GraphicsPath path, RectangleF rc)
		{
			// Make all coordinates to be scaled to this rect.
			PointF[]	pts = new PointF[15];
			pts[0].X = rc.Left;
			pts[0].Y = rc.Bottom - (rc.Height / 16.0f);
			pts[1].X = rc.Left;
			pts[1].Y = rc.Top + (rc.Height / 4.0f);
			pts[2].X = rc.Left + (rc.Width / 8.0f);
			pts[2].Y = rc.Top + (rc.Height / 4.0f);
			pts[3].X = rc.Left + (rc.Width / 8.0f);
			pts[3].Y = rc.Top + (rc.Height / 4.0f) - (rc.Height / 8.0f);
			pts[4].X = rc.Left + (rc.Width / 4.0f);
			pts[4].Y = rc.Top + (rc.Height / 4.0f) - (rc.Height / 8.0f);
			pts[5].X = rc.Left + (rc.Width / 4.0f);
			pts[5].Y = rc.Top;
			pts[6].X = rc.Right;
			pts[6].Y = rc.Top;
			pts[7].X = rc.Right;
			pts[7].Y = rc.Bottom - (rc.Height / 4.0f);
			pts[8].X = rc.Right - (rc.Width / 8.0f);
			pts[8].Y = rc.Bottom - (rc.Height / 4.0f);
			pts[9].X = rc.Right - (rc.Width / 8.0f);
			pts[9].Y = rc.Bottom - (rc.Height / 8.0f);
			pts[10].X = rc.Right - (rc.Width / 4.0f);
			pts[10].Y = rc.Bottom - (rc.Height / 8.0f);
			pts[11].X = rc.Right - (rc.Width / 4.0f);
			pts[11].Y = rc.Bottom - ((3.0f * rc.Height) / 64.0f);
			pts[12].X = rc.Right - (rc.Width / 4.0f) - ((3.0f * rc.Width) / 16.0f);
			pts[12].Y = rc.Bottom - ((3 * rc.Height) / 32.0f);
			pts[13].X = rc.Left + ((3.0f * rc.Width) / 16.0f);
			pts[13].Y = rc.Bottom;
			pts[14].X = rc.Left;
			pts[14].Y = rc.Bottom - ((3.0f * rc.Height) / 64.0f);

			// The first control rises from y = 0.906 to 0.8125 and the second drops from 1.0 to
			// 1.094, deepening the wave.
			pts[12].Y -= (3.0f * rc.Height / 32.0f);
			pts[13].Y += (3.0f * rc.Height / 32.0f);

			PointF[]	ptsLine = new PointF[12];
			// Only the first 12 points become straight segments; pts[11] is shared with the
			// Bezier's start, so the outline continues without a gap.
			System.Array.Copy(pts, ptsLine, 12);

			path.AddLines(ptsLine);
			path.AddBezier(pts[11], pts[12], pts[13], pts[14]);
			path.StartFigure();

			// Each StartFigure keeps the inner edges apart from the outline and from each other.
			path.AddLine(pts[2].X, pts[2].Y, pts[10].X, pts[2].Y);
			path.StartFigure();
			path.AddLine(pts[10].X, pts[2].Y, pts[10].X, pts[10].Y);
			path.StartFigure();
			path.AddLine(pts[4].X, pts[4].Y, pts[8].X, pts[4].Y);
			path.StartFigure();
			path.AddLine(pts[8].X, pts[4].Y, pts[8].X, pts[8].Y);
		}

		/// <summary>
		/// Both sides are straight, inset h/16 from top and bottom, and the top and bottom are
		/// Bezier waves. Each wave has one control pulled inward and one pushed outside (top - h/8,
		/// bottom + h/8), so both edges dip near x = 0.25 and rise near x = 0.75 in parallel. The
		/// last Bezier ends at lb, where the first line starts.
		/// </summary>
		private static void	MakePunchedTapePath( GraphicsPath path, RectangleF rc)
		{
			// Make all coordinates to be scaled to this rect.
			PointF	lb = new PointF(rc.Left, rc.Bottom - rc.Height / 16.0f);
			PointF	lt = new PointF(rc.Left, rc.Top + rc.Height / 16.0f);
			PointF	p1c = new PointF(rc.Left + rc.Width / 4.0f,
				rc.Top + rc.Height / 4.0f);
			PointF	p2c = new PointF(rc.Right - rc.Width / 4.0f,
				rc.Top - rc.Height / 8.0f);
			PointF	rt = new PointF(rc.Right, rc.Top + rc.Height / 16.0f);
			PointF	rb = new PointF(rc.Right, rc.Bottom - rc.Height / 16.0f);
			PointF	p3c = new PointF(rc.Right - rc.Width / 4.0f,
				rc.Bottom - rc.Height / 4.0f);
			PointF	p4c = new PointF(rc.Left + rc.Width / 4.0f,
				rc.Bottom + rc.Height / 8.0f);
			
			path.AddLine(rc.Left, rc.Bottom - rc.Height / 16.0f, 
				rc.Left, rc.Top + rc.Height / 16.0f);
			path.AddBezier(lt, p1c, p2c, rt);
			path.AddLine(rc.Right, rc.Top + rc.Height / 16.0f, 
				rc.Right, rc.Bottom - rc.Height / 16.0f);
			path.AddBezier(rb, p3c, p4c, lb);
		}

		/// <summary>
		/// Ten-point double-headed horizontal arrow: tips at the left and right midpoints, heads
		/// w/4 deep, and a shaft from y = 0.25 to 0.75.
		/// </summary>
		private static void	MakeTransportPath( GraphicsPath path, RectangleF rc)
		{
			// Make all coordinates to be scaled to this rect.
			PointF[]	pts = new PointF[10];
			pts[0].X = rc.Left;
			pts[0].Y = rc.Top + rc.Height/2.0f;
			pts[1].X = rc.Left + rc.Width/4.0f;
			pts[1].Y = rc.Top;
			pts[2].X = rc.Left + rc.Width/4.0f;
			pts[2].Y = rc.Top + rc.Height/4.0f;
			pts[3].X = rc.Right - rc.Width/4.0f;
			pts[3].Y = rc.Top + rc.Height/4.0f;
			pts[4].X = rc.Right - rc.Width/4.0f;
			pts[4].Y = rc.Top;
			pts[5].X = rc.Right;
			pts[5].Y = rc.Top + rc.Height/2.0f;
			pts[6].X = rc.Right - rc.Width/4.0f;
			pts[6].Y = rc.Bottom;
			pts[7].X = rc.Right - rc.Width/4.0f;
			pts[7].Y = rc.Bottom - rc.Height/4.0f;
			pts[8].X = rc.Left + rc.Width/4.0f;
			pts[8].Y = rc.Bottom - rc.Height/4.0f;
			pts[9].X = rc.Left + rc.Width/4.0f;
			pts[9].Y = rc.Bottom;
			
			path.AddLines(pts);
			path.CloseFigure();
		}

		/// <summary>
		/// Adds the corner arcs clockwise from the top-right, each size.Width by size.Height, so
		/// size is the corner's diameter. GraphicsPath joins consecutive arcs with the straight
		/// sides, and CloseFigure adds the last side. A zero or negative width or height adds
		/// nothing, leaving the path empty.
		/// </summary>
		private static void RoundedRectangle( GraphicsPath path, RectangleF rc, SizeF size)
		{
			if (rc.Width > 0 && rc.Height > 0)
			{
			
				path.AddArc(	rc.Right - size.Width,
					rc.Top,
					size.Width, size.Height,
					270, 90);
				path.AddArc(	rc.Right - size.Width,
					rc.Bottom - size.Height,
					size.Width, size.Height,
					0, 90);
				path.AddArc(	rc.Left,
					rc.Bottom - size.Height,
					size.Width, size.Height,
					90, 90);
				path.AddArc(	rc.Left,
					rc.Top,
					size.Width, size.Height,
					180, 90);
				path.CloseFigure();
			}
		}

		/// <summary>
		/// Returns the vertices for the polygon-based styles inside rc, or null for any style not
		/// listed here.
		/// </summary>
		private static PointF[]	GetPolyPoint( NodeShapeStyle style, RectangleF rc)
		{
			float		angle, degToRad, angleStep;

			PointF[]	points = null;
			switch (style)
			{
				case
					NodeShapeStyle.Decision:
				case
					NodeShapeStyle.Hexagon:
			case	NodeShapeStyle.Losange:
			case
				NodeShapeStyle.Octogon:
				case
					NodeShapeStyle.Pentagon:
				case
					NodeShapeStyle.Preparation:
						case
					NodeShapeStyle.Sort:
				{
					// Vertices lie on the inscribed ellipse, X from sine and Y from cosine, so
					// angle 0 is bottom-middle and 90 is the right edge. Pentagon, Hexagon and
					// Preparation start at 90, so the six-point shapes get flat top and bottom
					// edges: (0.75, 0.067) to (0.25, 0.067).
					angle = 0.0f;
					int	num  = 0;

					switch (style)
					{
						
						case
							NodeShapeStyle.Decision:
							case
							NodeShapeStyle.Losange:
				case 
							NodeShapeStyle.Sort:
						{
							num = 4;
							points = new PointF[num];
							break;
						}
						
						case NodeShapeStyle.Pentagon:
						{
							num = 5;
							points = new PointF[num];
							angle = 90.0f;
							break;
						}
						case
							NodeShapeStyle.Hexagon:
						case
							NodeShapeStyle.Preparation:
						{
							num = 6;
							points = new PointF[num];
							angle = 90.0f;
							break;
						}
						case
							NodeShapeStyle.Octogon:
						{
							num = 8;
							points = new PointF[num];
							break;
						}
					}
				
					degToRad = 0.017453333f;
					// Integer division gives steps of 90, 72, 60 and 45 for 4, 5, 6 and 8 points,
					// all exact. Decision from angle 0 yields (0.5, 1), (1, 0.5), (0.5, 0) and (0,
					// 0.5).
					angleStep =  360 / num;
					
					for (int i = 0; i < num; i++)
					{
						// angle is kept in degrees between iterations; it is converted to radians
						// for Sin and Cos and back again before the step is added.
						angle = (angle)*degToRad;
						points[i].X = (rc.Left + rc.Width/2 + (rc.Width/2)*(float)Math.Sin(angle));
						points[i].Y = (rc.Top + rc.Height/2 + (rc.Height/2)*(float)Math.Cos(angle));
						angle =  (angle)/degToRad + angleStep;
					}
					break;
				}
				// Trapezoid: the left side is full height and the right side is inset h/5 at top
				// and bottom.
				case	NodeShapeStyle.ManualOperation:
			{
				points = new PointF[4];
				points[0].X = rc.Left;
				points[0].Y = rc.Top;
				points[1].X = rc.Left + rc.Width;
			points[1].Y = rc.Top + rc.Height/5;
				points[2].X = rc.Left + rc.Width;
			points[2].Y = rc.Top + rc.Height - rc.Height/5;
				points[3].X = rc.Left;
				points[3].Y = rc.Top + rc.Height;
				break;
			}
			
			// The top-left corner is lowered by h/5, giving a top edge that rises to the right.
			case NodeShapeStyle.ManualInput:
			{
				points = new PointF[4];
				points[0].X = rc.Left;
			points[0].Y = rc.Top + rc.Height/5;
				points[1].X = rc.Left + rc.Width;
				points[1].Y = rc.Top;
				points[2].X = rc.Left + rc.Width;
				points[2].Y = rc.Top + rc.Height;
				points[3].X = rc.Left;
				points[3].Y = rc.Top + rc.Height;
				break;
			}
			
			// Top edge, diagonal to bottom-left, bottom edge, diagonal back to the start; the
			// crossing diagonals make two triangles meeting at the centre.
			case NodeShapeStyle.Collate:
			{
				points = new PointF[5];
				points[0].X = rc.Left;
				points[0].Y = rc.Top;
				points[1].X = rc.Left + rc.Width;
				points[1].Y = rc.Top;
				points[2].X = rc.Left;
				points[2].Y = rc.Top + rc.Height;
				points[3].X = rc.Left + rc.Width;
				points[3].Y = rc.Top + rc.Height;
				points[4].X = rc.Left;
				points[4].Y = rc.Top;
				break;
			}
			
				// Parallelogram whose top edge is shifted w/4 right of the bottom edge.
				case	NodeShapeStyle.Data:
			{
				points = new PointF[4];
				points[0].X = rc.Left + rc.Width/4;
				points[0].Y = rc.Top;
				points[1].X = rc.Left + rc.Width;
				points[1].Y = rc.Top;
				points[2].X = rc.Left + rc.Width - rc.Width/4;
				points[2].Y = rc.Top + rc.Height;
				points[3].X = rc.Left;
				points[3].Y = rc.Top + rc.Height;
				break;
			}
			
			// 22 points every 15 degrees from -45 to 270, X from cosine and Y minus sine, so they
			// run counter-clockwise on screen from (0.854, 0.854) to bottom-middle (0.5, 1).
			// Points 22 and 23 go right along the bottom and up to the first point's height,
			// adding a tail at the lower right.
			case	NodeShapeStyle.SequentialAccessStorage:
			{
				points = new PointF[24];
				degToRad = (0.017453333f);
				angle = -45.0f;
				
				for (int i = 0; i < 22; i++)
				{
					angle = (angle)*degToRad;
					points[i].X = (rc.Left + (rc.Width/2) + ((rc.Width/2) * (float)Math.Cos(angle)));
					points[i].Y = (rc.Top + (rc.Height/2) - ((rc.Height/2)*(float)Math.Sin(angle)));
					angle = (angle)/degToRad + 15.0f;
				}
				
				points[22].X= rc.Left + rc.Width;
				points[22].Y= points[21].Y;
				points[23].X= rc.Left + rc.Width;
				points[23].Y= points[0].Y;
				break;
			}
			
			
			
			// Rectangle on the left half joined to a point at the right midpoint (1, 0.5).
			case	NodeShapeStyle.OffPageConnection:
			{
				points =  new PointF[5];
				points[0] = new PointF(rc.Left + rc.Width, rc.Top + rc.Height/2);
				points[1] = new PointF(rc.Left + rc.Width/2, rc.Top + rc.Height);
				points[2] = new PointF(rc.Left, rc.Top + rc.Height);
				points[3] = new PointF(rc.Left, rc.Top);
				points[4] = new PointF(rc.Left + rc.Width/2, rc.Top);
				break;
			}
			
				// Chevron pointing right, tip at (1, 0.5) and notch at (0.25, 0.5).
				case 
				NodeShapeStyle.ProcessIso9000:
			{
				points = new PointF[6];
				points[0] = new PointF(rc.Left + rc.Width, rc.Top + rc.Height/2);
				points[1] = new PointF(rc.Left + rc.Width - rc.Width/4, rc.Top + rc.Height);
				points[2] = new PointF(rc.Left, rc.Top + rc.Height);
				points[3] = new PointF(rc.Left + rc.Width/4, rc.Top + rc.Height/2);
				points[4] = new PointF(rc.Left, rc.Top);
				points[5] = new PointF(rc.Left + rc.Width - rc.Width/4, rc.Top);
				break;
			}
			
			// Rectangle with its top-left corner cut from (0, h/6) to (w/6, 0).
			case	NodeShapeStyle.Card:
			{
				points = new PointF[5];
				points[0] = new PointF(rc.Left + rc.Width/6, rc.Top);
				points[1] = new PointF(rc.Left + rc.Width, rc.Top);
				points[2] = new PointF(rc.Left + rc.Width, rc.Top + rc.Height);
				points[3] = new PointF(rc.Left, rc.Top + rc.Height);
				points[4] = new PointF(rc.Left, rc.Top + rc.Height/6);
				break;
			}
			}
			return points;
		}
		
	
	
	/// <summary>
	/// A style without a case returns null.
	/// </summary>
	public static GraphicsPath GetLinkArrowStyle(LinkArrowStyle style, float w, float h)
	{
		switch (style)
		{
		case	LinkArrowStyle.Circle:
		{
			return PredefinedGeometry.GetCirclePath(w, h);
		}
		case	LinkArrowStyle.Arrow:
		{
			return PredefinedGeometry.GetArrowPath(w, h);
		}
		case	LinkArrowStyle.Arrow2:
		{
			return PredefinedGeometry.GetArrow2Path(w, h);
		}
		case	LinkArrowStyle.HalfArrow:
		{
			return PredefinedGeometry.GetHalfArrowPath(w, h);
		}
		case	LinkArrowStyle.OpenedArrow:
		{
			return PredefinedGeometry.GetOpenedArrowPath(w, h);
		}
		case	LinkArrowStyle.Losange:
		{
			return PredefinedGeometry.GetLosangePath(w, h);
		}
		case	LinkArrowStyle.Fork:
		{
			return PredefinedGeometry.GetForkPath(w, h);
		}
		case	LinkArrowStyle.ClosedFork:
		{
			return PredefinedGeometry.GetClosedForkPath(w, h);
		}
		case	LinkArrowStyle.Many:
		{
			return PredefinedGeometry.GetManyPath(w, h);
		}
		case	LinkArrowStyle.ManyOptional:
		{
			return PredefinedGeometry.GetManyOptionalPath(w, h);
		}
		case	LinkArrowStyle.OneOrMany:
		{
			return PredefinedGeometry.GetOneOrManyPath(w, h);
		}
		case	LinkArrowStyle.One:
		{
			return PredefinedGeometry.GetOnePath(w, h);
		}
		case	LinkArrowStyle.OneOptional:
		{
			return PredefinedGeometry.GetOneOptionalPath(w, h);
		}
		case	LinkArrowStyle.OpenedHalfArrow:
		{
			return PredefinedGeometry.GetOpenedHalfArrowPath(w, h);
		}
		}
		
		return null;
	}
		
		private static GraphicsPath	GetCirclePath(float w, float h)
		{
			GraphicsPath	path = new GraphicsPath();
			// Ellipse filling the whole w by h box.
			path.AddEllipse(new RectangleF(0, 0, w, h));
			return path;
		}
		
		private static GraphicsPath	GetArrowPath(float w, float h)
		{
			GraphicsPath path = new GraphicsPath();
			// Filled triangle with its base on x = 0 and its tip at (w, h/2).
			PointF[] pts = new PointF[]{new PointF(0, 0), new PointF(w, h/2), new PointF(0, h)};
			path.AddPolygon(pts);
			return path;
		}
		
		private static GraphicsPath	GetArrow2Path(float w, float h)
		{
			GraphicsPath	path = new GraphicsPath();
			// The first point (w/4, h/2) pulls the back edge inward, giving a notched head.
			PointF[]	pts = new PointF[]{new PointF(w/4, h/2),new PointF(0, 0), new PointF(w, h/2), new PointF(0, h)};
			
			path.AddPolygon(pts);
			return path;
		}
		
		private static GraphicsPath	GetOpenedArrowPath(float w, float h)
		{
			GraphicsPath path = new GraphicsPath();
			
			// Two open strokes from the tip (w, h/2) to (0, 0) and (0, h), with no base.
			path.AddLine(new PointF(w, h/2), new PointF(0, 0));
			path.AddLine(new PointF(w, h/2), new PointF(0, h));
			
			return path;
		}
		
		
		private static GraphicsPath	GetLosangePath(float w, float h)
		{
			GraphicsPath path = new GraphicsPath();
			// Diamond with its vertices at the midpoints of the box's sides.
			PointF[] pts = new PointF[]{new PointF(0, h/2), new PointF(w/2, h) , new PointF(w, h/2),new PointF(w/2, 0)};
			
			path.AddPolygon(pts);
			
			return path;
		}
		
		
		private static GraphicsPath	GetForkPath(float w, float h)
		{
			GraphicsPath	path = new GraphicsPath();
			// Point at (0, h/2) and wide side on x = w, the reverse of GetArrowPath.
			PointF[]	pts = new PointF[]{new PointF(0, h/2), new PointF(w, 0), new PointF(w, h)};
			
			path.AddPolygon(pts);
			
			return path;
		}
		
		
		private static GraphicsPath	GetClosedForkPath(float w, float h)
		{
			GraphicsPath	path = new GraphicsPath();
			PointF[]	pts = new PointF[]{new PointF(0, h/2), new PointF(w, 0), new PointF(w, h)};
			path.AddPolygon(pts);
			// Adds a separate bar along x = 0 spanning the full height.
			path.AddLine(new PointF(0, h), new PointF(0, 0));
			
			return path;
		}
		
		
		private static GraphicsPath	GetManyPath(float w, float h)
		{
			GraphicsPath	path = new GraphicsPath();
			
			// Crow's foot: two strokes fanning from (0, h/2) to the corners at x = w.
			path.AddLine(new PointF(0, h/2), new PointF(w, 0));
			path.AddLine(new PointF(0, h/2), new PointF(w, h));
			
			return path;
		}
		
		
		private static GraphicsPath	GetOneOrManyPath(float w, float h)
		{
			GraphicsPath	path = new GraphicsPath();
			// These two strokes form a full-height bar on x = 0 before the crow's foot strokes.
			path.AddLine(new PointF(0, h/2), new PointF(0, 0));
			path.AddLine(new PointF(0, h/2), new PointF(0, h));
			path.AddLine(new PointF(0, h/2), new PointF(w, 0));
			path.AddLine(new PointF(0, h/2), new PointF(w, h));
			
			return path;
		}
		
		
		private static GraphicsPath	GetOnePath(float w, float h)
		{
			GraphicsPath	path = new GraphicsPath();
			// Bar on x = 0 crossed at mid-height by a stroke out to x = w.
			path.AddLine(new PointF(0, 0), new PointF(0, h));
			path.AddLine(new PointF(0, h/2), new PointF(w, h/2));
			
			return path;
		}
		
		
		private static GraphicsPath	GetManyOptionalPath(float w, float h)
		{
			RectangleF		ellipseRect = new RectangleF(0, 0, w/2, h);
			GraphicsPath	path = new GraphicsPath();
			
			// Two 180-degree arcs, closed, form an ellipse in the left half; the crow's foot then
			// fans from (w/2, h/2).
			path.AddArc(ellipseRect, 0, 180);
			path.AddArc(ellipseRect, 180, 180);
			path.CloseFigure();
			
			path.AddLine(new PointF(w/2, h/2), new PointF(w, 0));
			path.AddLine(new PointF(w/2, h/2), new PointF(w, h));
			
			return path;
		}
		
		
		private static GraphicsPath	GetOneOptionalPath(float w, float h)
		{
			RectangleF		ellipseRect = new RectangleF(0, 0, w/2, h);
			GraphicsPath	path = new GraphicsPath();
			
			path.AddArc(ellipseRect, 0, 180);
			path.AddArc(ellipseRect, 180, 180);
			path.CloseFigure();
			
			
			path.AddLine(new PointF(3 * w/4, h/2), new PointF(3 * w/4, 0));
			path.AddLine(new PointF(3 * w/4, h/2), new PointF(3 * w/4, h));
			
			
			Matrix	tr = new Matrix();
			// The shift puts the circle between -w/4 and w/4 and the bar at x = w/2.
			tr.Translate(-w/4, 0);
			path.Transform(tr);
			
			return path;
		}
		
		
		private static GraphicsPath	GetHalfArrowPath(float w, float h)
		{
			GraphicsPath	path = new GraphicsPath();
			// Upper half of the arrow triangle, from (0, 0) to the tip and back along the centre
			// line.
			PointF[]	pts = new PointF[]{new PointF(0, 0), new PointF(w, h/2), new PointF(0, h/2)};
			
			path.AddPolygon(pts);
			
			Matrix	tr = new Matrix();
			// The shift places the half arrow between y = -h/4 and h/4.
			tr.Translate(0, -h/4);
			path.Transform(tr);
			
			return path;
		}
		
		
		private static GraphicsPath	GetOpenedHalfArrowPath(float w, float h)
		{
			GraphicsPath	path = new GraphicsPath();
			
			// A single stroke from the tip (w, h/2) to (0, 0), shifted up by h/4 like the half
			// arrow.
			path.AddLine(new PointF(w, h/2), new PointF(0, 0));
			
			Matrix	tr = new Matrix();
			tr.Translate(0, -h/4);
			path.Transform(tr);
			
			return path;
		}		
		/// <summary>
		/// Centre of rc, used for the Or and SummingJunction crosses and as the rotation pivot.
		/// </summary>
		private static PointF	CenterPoint( RectangleF rc)
		{
			return new PointF(rc.Left + rc.Width/2, rc.Top + rc.Height/2);
		}

		private static PointF	MiddlePoint( PointF pt1, PointF pt2)
		{
			return new PointF((pt1.X + pt2.X)/2, (pt1.Y + pt2.Y)/2);
		}
	}
}

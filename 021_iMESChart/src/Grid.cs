/*
 * Two typed wrappers over CollectionBase hold Axis and DataZoom objects and give each an index
 * getter, Add, IndexOf, Insert, Remove and a copy into a generic List. Every call goes through
 * CollectionBase.List, so the base class validates each change: a null item is rejected, and
 * Remove throws when the item is not present. Add turns any such failure into -1 instead of an
 * exception.
 */
using iMESChart.Drawing.Charts;
using iMESChart.Option;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing.Design;

namespace iMESChart
{
    /// <summary>
    /// Typed list of Axis items, kept by the base class in an inner ArrayList.
    /// </summary>
    public sealed class AxisCollection : CollectionBase
    {
        public Axis this[int index]
        {
            // The as cast yields null, not an exception, for an item of another type added through
            // the base's non-generic IList; an index out of range throws
            // ArgumentOutOfRangeException.
            get { return List[index] as Axis; }
        }

        /// <summary>
        /// 向集合添加一项。
        /// </summary>
        /// <param name="value"></param>
        /// <returns>追加的结果必须能证明添加成功||失败,添加成功返回：集合新项的索引(>=0)</returns>
        public int Add(Axis value)
        {
            try
            {
                List.Add(value);
                // Items are appended at the end, so Count - 1 is the new index: adding to a
                // collection of 2 items returns 2.
                return List.Count - 1;
            }
            catch (Exception)
            {
                // A null value, which the base class rejects, ends up here as -1.
                return -1;
            }
        }

        public int IndexOf(Axis value)
        {
            return List.IndexOf(value);
        }

        public void Insert(int index, Axis value)
        {
            List.Insert(index, value);
        }

        public void Remove(Axis value)
        {
            // Unlike List<T>.Remove, the base's IList.Remove throws ArgumentException when the
            // value is not in the collection.
            List.Remove(value);
        }

        public List<Axis> ToList()
        {
            // A new list, so later changes to it do not reach this collection.
            List<Axis> list = new List<Axis>();
            foreach (object item in List)
                list.Add(item as Axis);

            return list;
        }
    }

    /// <summary>
    /// Same shape and rules as AxisCollection, for DataZoom items.
    /// </summary>
    public sealed class DataZoomCollection : CollectionBase
    {
        public DataZoom this[int index]
        {
            get { return List[index] as DataZoom; }
        }

        /// <summary>
        /// 向集合添加一项。
        /// </summary>
        /// <param name="value"></param>
        /// <returns>追加的结果必须能证明添加成功||失败,添加成功返回：集合新项的索引(>=0)</returns>
        public int Add(DataZoom value)
        {
            try
            {
                List.Add(value);
                return List.Count - 1;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        public int IndexOf(DataZoom value)
        {
            return List.IndexOf(value);
        }

        public void Insert(int index, DataZoom value)
        {
            List.Insert(index, value);
        }

        public void Remove(DataZoom value)
        {
            List.Remove(value);
        }

        public List<DataZoom> ToList()
        {
            List<DataZoom> list = new List<DataZoom>();
            foreach (object item in List)
                list.Add(item as DataZoom);

            return list;
        }
    }
}

namespace Lassalle.Geometries
{
    /// <summary>
    /// Shape styles
    /// </summary>
    public enum NodeShapeStyle
    {
        /// <summary>
        ///  Alternate process
        /// </summary>
        AlternateProcess = 0,

        /// <summary>
        ///  Card
        /// </summary>
        Card = 1,

        /// <summary>
        ///  Collate
        /// </summary>
        Collate = 2,

        /// <summary>
        ///  Connector
        /// </summary>
        Connector = 3,

        /// <summary>
        ///  Data
        /// </summary>
        Data = 4,

        /// <summary>
        ///  Decision
        /// </summary>
        Decision = 5,

        /// <summary>
        ///  Delay
        /// </summary>
        Delay = 6,

        /// <summary>
        ///  Direct access storage
        /// </summary>
        DirectAccessStorage = 7,

        /// <summary>
        ///  Display
        /// </summary>
        Display = 8,

        /// <summary>
        ///  Document
        /// </summary>
        Document = 9,

        /// <summary>
        /// Ellipse
        /// </summary>
        Ellipse = 10,

        /// <summary>
        ///  Extract
        /// </summary>
        Extract = 11,

        /// <summary>
        /// Hexagon
        /// </summary>
        Hexagon = 12,

        /// <summary>
        ///  Internal Storage
        /// </summary>
        InternalStorage = 13,

        /// <summary>
        /// Losange
        /// </summary>
        Losange = 14,

        /// <summary>
        ///  Magnetic disk
        /// </summary>
        MagneticDisk = 15,

        /// <summary>
        ///  Manual input
        /// </summary>
        ManualInput = 16,

        /// <summary>
        ///  Manual operation
        /// </summary>
        ManualOperation = 17,

        /// <summary>
        ///  Merge
        /// </summary>
        Merge = 18,

        /// <summary>
        ///  Multi document
        /// </summary>
        MultiDocument = 19,

        /// <summary>
        /// Octogon
        /// </summary>
        Octogon = 20,

        /// <summary>
        ///  Off page connection
        /// </summary>
        OffPageConnection = 21,

        /// <summary>
        ///  Or
        /// </summary>
        Or = 22,

        /// <summary>
        ///  Or Gate
        /// </summary>
        OrGate = 23,

        /// <summary>
        /// Pentagon
        /// </summary>
        Pentagon = 24,

        /// <summary>
        ///  Predefined process
        /// </summary>
        PredefinedProcess = 25,

        /// <summary>
        ///  Preparation
        /// </summary>
        Preparation = 26,

        /// <summary>
        ///  Process
        /// </summary>
        Process = 27,

        /// <summary>
        ///  Process iso 9000
        /// </summary>
        ProcessIso9000 = 28,

        /// <summary>
        ///  Punched tape
        /// </summary>
        PunchedTape = 29,

        /// <summary>
        /// Rectangle
        /// </summary>
        Rectangle = 30,

        /// <summary>
        /// RoundRect
        /// </summary>
        RoundRect = 31,

        /// <summary>
        ///  Sequential acces storage
        /// </summary>
        SequentialAccessStorage = 32,

        /// <summary>
        ///  Stored data
        /// </summary>
        StoredData = 33,

        /// <summary>
        ///  Summing junction
        /// </summary>
        SummingJunction = 34,

        /// <summary>
        ///  Sort
        /// </summary>
        Sort = 35,

        /// <summary>
        ///  Termination
        /// </summary>
        Termination = 36,

        /// <summary>
        ///  Transport
        /// </summary>
        Transport = 37,

        /// <summary>
        /// Triangle
        /// </summary>
        Triangle = 38,

        /// <summary>
        /// Triangle rectangle
        /// </summary>
        TriangleRectangle = 39,
    }
}

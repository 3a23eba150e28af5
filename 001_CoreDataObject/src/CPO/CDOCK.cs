namespace Core.DataObject.CPO
{
    public class CDOCK
    {
        /// <summary>
        /// RPK
        /// </summary>
        public string RPK { get; set; }
        /// <summary>
        /// RIV
        /// </summary>
        public string RIV{ get; set; }
        /// <summary>
        /// DPK
        /// </summary>
        public string DPK{ get; set; }
        /// <summary>
        /// DIV
        /// </summary>
        public string DIV{ get; set; }
    }
}

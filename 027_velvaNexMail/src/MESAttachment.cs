namespace velvaNex.Mail
{
    /// <summary>
    /// One attachment of a mail: a file on disk (Path) or data in memory (Data), sent as FileName.
    /// </summary>
    public class MESAttachment
    {
        public MESAttachment(string fileName, string path)
        {
            FileName = fileName;
            Path = path;
        }

        public MESAttachment(string fileName, byte[] data)
        {
            FileName = fileName;
            Data = data;
        }

        public string FileName { get; set; }

        public string Path { get; set; }

        public byte[] Data { get; set; }
    }
}

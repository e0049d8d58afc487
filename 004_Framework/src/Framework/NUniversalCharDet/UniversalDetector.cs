using Ude;

namespace Framework.NUniversalCharDet
{
    /// <summary>
    /// Guesses the charset of a byte stream; the detection is done by Ude's CharsetDetector.
    /// </summary>
    public class UniversalDetector
    {
        private readonly CharsetDetector detector = new CharsetDetector();

        public UniversalDetector(object listener)
        {
        }

        public bool IsDone()
        {
            return detector.IsDone();
        }

        public void HandleData(byte[] buf, int offset, int length)
        {
            detector.Feed(buf, offset, length);
        }

        public void DataEnd()
        {
            detector.DataEnd();
        }

        public string GetDetectedCharset()
        {
            return detector.Charset;
        }

        public void Reset()
        {
            detector.Reset();
        }
    }
}

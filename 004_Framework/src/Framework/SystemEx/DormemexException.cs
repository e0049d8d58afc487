/*
 * An exception type that writes a warning trace entry from inside each of its constructors, so
 * every instance is logged when it is created, even if it is never thrown or caught.
 */
using System;
using Framework.Utility;

namespace Framework.SystemEx
{
    /// <summary>
    /// 自定义异常
    /// </summary>
    public class DormemexException : Exception
    {
        public DormemexException()
            : base()
        {
            // Message is read after the base constructor has run, so when no message is given it
            // holds the runtime's default text.
            Log.W(new object[]
            {
                "DormemexException()",
                this.Message
            });
        }

        public DormemexException(string message)
            : base(message)
        {
            Log.W(new object[]
            {
                "DormemexException()",
                this.Message
            });
        }

        public DormemexException(string message, Exception innerException)
            : base(message, innerException)
        {
            Log.W(new object[]
            {
                "DormemexException()",
                this.Message
            });
            // When an inner exception is present, it is logged as a second, separate warning, and
            // Log.W writes it out through its ToString text.
            if (innerException != null)
            {
                Log.W(new object[]
                {
                    "InnerException:",
                    innerException
                });
            }
        }
    }
}

/*
 * Captures everything written to Console.Out and re-raises it as TextWritten events carrying the
 * text. Creating an instance redirects the process-wide console output to it.
 */
using System;
using System.IO;
using System.Text;

namespace Bellatec.MasterInstaller.Logger
{
    class TextWrittenEventArgs : EventArgs
    {
        public string NewText;

        public TextWrittenEventArgs(string newText)
        {
            this.NewText = newText; 
        }
    }

    class EventRaisingWriter : TextWriter
    {
        public override Encoding Encoding
        {
            get { return Encoding.Default; }
        }

        public EventRaisingWriter()
        {
            Console.SetOut(this);
        }

        public event EventHandler<TextWrittenEventArgs> TextWritten;

        protected virtual void OnTextWritten(TextWrittenEventArgs e)
        {
            if (TextWritten != null)
                TextWritten(this, e); 
        }

        /// <summary>
        /// Write(char) and WriteLine(string) both route here, so each character, or a line with
        /// NewLine appended, arrives as one event; with no subscribers the text is dropped.
        /// </summary>
        public override void Write(string value)
        {
            OnTextWritten(new TextWrittenEventArgs(value));
        }

        public override void Write(char value)
        {
            this.Write(value.ToString());
        }

        public override void WriteLine(string value)
        {
            this.Write(value + NewLine);
        }

    }
}

/*
 * Carries the outcome of one reader operation to event handlers: a tag list, a no-read, a barcode,
 * an error or a captured image, chosen by which constructor builds the instance. Values are set in
 * the constructors and read through getter-only properties, though _barcode and _error are also
 * public fields. Flags a constructor does not set keep their default of false.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;

namespace ZalraRex
{
    public class ReaderEventArgs
    {
        #region Private Data Members
        private List<string> _tagList;
        private int _size;
        private int _format;
        private bool _isImage;
        private Image _image;
        public string _barcode;   // needs to be public for reflection
        public string _error;     // needs to be public for reflection
        private bool _isError;
        private bool _noRead;
        #endregion

        #region Constructors

        public ReaderEventArgs(List<string> TagList)
        {
            _isError = false;
            _noRead = false;
            _isImage = false;
            _tagList = TagList;
        }

        public ReaderEventArgs(bool NoRead)
        {
            _noRead = NoRead;
            _isError = false;
            _isImage = false;
        }

        public ReaderEventArgs(string Barcode)
        {
            _noRead = false;
            _isError = false;
            _isImage = false;
            _barcode = Barcode;
        }

        /// <summary>
        /// IsError becomes true whatever bool is passed; only Error carries the message.
        /// </summary>
        public ReaderEventArgs(bool IsError, string Error)
        {
            _isError = true;
            _isImage = false;
            _error = Error;
        }

        /// <summary>
        /// Builds the error text from a composite format string, e.g. format "Port {0} closed" with
        /// 3 gives "Port 3 closed", and logs it as an error trace under Sender.
        /// </summary>
        public ReaderEventArgs(string Sender, string format, params object[] prms)
        {
            _isError = true;
            _isImage = false;  
            _error = string.Format(format, prms);

            // write a trace entry for this exception
            new TraceEntry(TraceLevel.Error, Sender, _error); 
        }

        /// <summary>
        /// Size and Format are stored as given; nothing here checks them against the image.
        /// </summary>
        public ReaderEventArgs(Image image, int Size, int Format)
        {
            _isError = false;
            _isImage = true;
            _image = image; 
            _size = Size;
            _format = Format;
        }

        #endregion

        #region Public Properties
        
        public List<string> TagList
        {
            get { return _tagList; }
        }
        
        public int Size
        {
            get { return _size; }
        }

        public int Format
        {
            get { return _format; }
        }
       
        public bool IsImage
        {
            get { return _isImage; }
        }

        public Image Image
        {
            get { return _image; }
        }

        public string Barcode
        {
            get { return _barcode; }
        }

        public string Error
        {
            get { return _error; }
        }

        public bool IsError
        {
            get { return _isError; }
        }
        
        public bool NoRead
        {
            get { return _noRead; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Checks error first, then no-read, and falls back to the barcode; tag-list and image
        /// instances land in that last branch, where a null barcode formats as an empty string.
        /// </summary>
        public override string ToString()
        {
            if (_isError)
            {
                return string.Format("ReaderEventArgs returned with Error: {0}", _error);
            }
            else if (_noRead)
            {
                return string.Format("ReaderEventArgs returned with NOREAD");
            }
            else
            {
                return string.Format("ReaderEventArgs returned Barcode: {0}", _barcode);
            }
        }
        #endregion
    }
}

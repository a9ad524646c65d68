using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Text;
using System.Text.RegularExpressions;

namespace ZalraRex
{
    /// <summary>
    /// Class is a collection of Filters
    /// </summary>
    public class MasterFilterClass
    {
        #region Private Variables

        /// <summary>
        /// List of Filter Classes
        /// </summary>
        private List<FilterClass> _filterList;
        /// <summary>
        /// Name used for tracing
        /// </summary>
        private string _name;
        /// <summary>
        /// Delimiter input is expected to have
        /// </summary>
        private char _delimIn;
        /// <summary>
        /// Delimiter output to be entered
        /// </summary>
        private char _delimOut;

        #endregion

        #region Public Properties

        /// <summary>
        /// Returns List of Filters
        /// </summary>
        public List<FilterClass> FilterList
        {
            get { return _filterList; }
        }
        /// <summary>
        /// Returns Name used in Tracing
        /// </summary>
        public string Name
        {
            get { return _name; }
        }
        /// <summary>
        /// Delimiter expected to be on message
        /// </summary>
        public char DelimIn
        {
            get { return _delimIn; }
        }
        /// <summary>
        /// Delimiter to be used in message
        /// </summary>
        public char DelimOut
        {
            get { return _delimOut; }
        }

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="name">Name used in tracing</param>
        /// <param name="delimIn">Delimiter expected on message | Ex: ','</param>
        /// <param name="delimOut">Delimiter returned on message | Ex: ' '</param>
        public MasterFilterClass(string name, char delimIn, char delimOut)
        {
            _filterList = new List<FilterClass>();
            _name = name;
            _delimIn = delimIn;
            _delimOut = delimOut;
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// Pass in a regular expression to filter barcode using Regular Expression syntax
        /// </summary>
        /// <param name="RegExpression"></param>
        public void AddBCRegularExpression(string RegExpression)
        {
            _filterList.Add(new FilterClass(Filter.RegularExpression, RegExpression));
        }
        /// <summary>
        /// Adds string Prefix for filtering the message
        /// </summary>
        /// <param name="prefix">Prefix for a particular barcode</param>
        public void AddBCPrefix(string prefix)
        {
            _filterList.Add(new FilterClass(Filter.Prefix, prefix));
        }
        /// <summary>
        /// Adds int for filtering barcode message by length
        /// </summary>
        /// <param name="len">Maximum length of a particular barcode</param>
        public void AddBCQtyMaxLength(int len)
        {
            _filterList.Add(new FilterClass(Filter.MaximumLength, len));
        }
        /// <summary>
        /// Adds postfix to filter message 
        /// </summary>
        /// <param name="postfix">Postfix for a particular barcode</param>
        public void AddBCPostfix(string postfix)
        {
            _filterList.Add(new FilterClass(Filter.Postfix, postfix));
        }
        /// <summary>
        /// Function filters barcode and returns true if an error occurs. 
        /// Error message is processed into string.
        /// </summary>
        /// <param name="message">Barcode message and error message to use</param>
        /// <returns>true if an error occur | false if an error does not occurr</returns>
        public bool FilterIt(ref string message)
        {
            // Filters run in list order and each contributes one barcode, so the output order
            // follows the order the filters were added, not the order in the scanned message.
            // Example with delimIn ',' and delimOut ' ': prefixes "B" then "A" on "A1,B2" give "B2
            // A1".
            StringBuilder sb = new StringBuilder();
            Filter currentFilter = Filter.Prefix;  //Default State
            List<string> tmpList = new List<string>();
            String[] split = new String[3]; //Should only expect 3 barcodes
            split = message.Split(new char[] { _delimIn });
            // With no filters the message is returned unchanged and reported as no error, even
            // when it holds no delimiter.
            if (_filterList.Count < 1)
                return false;

            foreach (FilterClass ListItem in _filterList)
            {
                // OutputString lives on the shared FilterClass, so it must be cleared here or a
                // match from an earlier call would hide a miss now.
                ListItem.OutputString = String.Empty;  //Reset result from any previous call
                int cnt = 0;    //Used to count # of barcodes found
                foreach (String s in split)
                {
                    // Records which kind of filter is being checked so the error text below names
                    // it.
                    currentFilter = ListItem.FilterSettings;
                    switch (ListItem.FilterSettings)
                    {
                        case Filter.Prefix:
                            if (s.StartsWith(ListItem.FilterStr))
                            {
                                ListItem.OutputString = s;
                                cnt++;
                            }
                            break;
                        case Filter.MaximumLength:
                            // A part exactly FilterInt characters long passes; only longer parts
                            // are skipped.
                            if (s.Length > ListItem.FilterInt)
                            {   //Skip
                            }
                            else
                            {   //Inc Cnt
                                ListItem.OutputString = s;
                                cnt++;
                            }
                            break;
                        case Filter.Postfix:
                            if (s.EndsWith(ListItem.FilterStr))
                            {
                                ListItem.OutputString = s;
                                cnt++;
                            }
                            break;
                        case Filter.RegularExpression:
                            // IsMatch finds the pattern anywhere in the part unless the pattern
                            // anchors itself with ^ and $.
                            if (Regex.IsMatch(s, ListItem.FilterStr))
                            {
                                ListItem.OutputString = s;
                                cnt++;
                            }
                            break;
                        default:
                            break;
                    }
                }
                // Each filter must match exactly one part; two matching parts are an error even
                // when they are identical, and the first failing filter ends the whole call.
                if (cnt > 1)    //Too many barcodes found
                {
                    if (currentFilter == Filter.Prefix)
                    {
                        new TraceEntry(TraceLevel.Info, _name, "Error Filtering Barcode: Too many barcodes with the same prefix found!");
                        // On any error, message is replaced by a readable explanation followed by
                        // the original input, so callers must not use it as barcode data once true
                        // is returned.
                        message = "Too many barcodes with the same prefix found!\nBarcode: " + message;
                        return true;
                    }
                    else if (currentFilter == Filter.MaximumLength)
                    {
                        new TraceEntry(TraceLevel.Info, _name, "Error Filtering Barcode: Too many barcodes with the same max length found!");
                        message = "Too many barcodes with the same max length found!\nBarcode: " + message;
                        return true;
                    }
                    else if (currentFilter == Filter.Postfix)
                    {
                        new TraceEntry(TraceLevel.Info, _name, "Error Filtering Barcode: Too many barcodes with the same postfix found!");
                        message = "Too many barcodes with the same postfix found!\nBarcode: " + message;
                        return true;
                    }
                    else if (currentFilter == Filter.RegularExpression)
                    {
                        new TraceEntry(TraceLevel.Info, _name, "Error Filtering Barcode: Too many barcodes with the same Regular Expression found!");
                        message = "Too many barcodes with the same Regular Expression found!\nBarcode: " + message;
                        return true;
                    }
                }
                // An empty part can never count as a match, because an empty OutputString is
                // treated as not found, even when a length or pattern filter accepts it.
                if (String.IsNullOrEmpty(ListItem.OutputString)) //Not found
                {
                    if (currentFilter == Filter.Prefix)
                    {
                        new TraceEntry(TraceLevel.Info, _name, "Error Filtering Barcode: Prefix not found");
                        message = "Prefix " + ListItem.FilterStr + " Not Found\nBarcode: " + message;
                        return true;
                    }
                    else if (currentFilter == Filter.MaximumLength)
                    {
                        new TraceEntry(TraceLevel.Info, _name, "Error Filtering Barcode: Barcode not found that is less than or equal to " + ListItem.FilterInt.ToString());
                        message = "Barcode not found that is less than or equal to " + ListItem.FilterInt.ToString() +
                                    "\nBarcode: " + message;
                        return true;
                    }
                    else if (currentFilter == Filter.Postfix)
                    {
                        new TraceEntry(TraceLevel.Info, _name, "Error Filtering Barcode: Postfix not found");
                        message = "Postfix " + ListItem.FilterStr + " Not Found\nBarcode: " + message;
                        return true;
                    }
                    else if (currentFilter == Filter.RegularExpression)
                    {
                        new TraceEntry(TraceLevel.Info, _name, "Error Filtering Barcode: Regular Expression not found");
                        message = "Regular Expression " + ListItem.FilterStr + " Not Found\nBarcode: " + message;
                        return true;
                    }
                }

                tmpList.Add(ListItem.OutputString); //Store barcode
                // Rejects the case where one part satisfies two filters, because that part would
                // otherwise be emitted twice. Only the newest entry is compared with those stored
                // before it.
                if (tmpList.Count > 1) //More than one barcode found
                {
                    List<string> duplicates = tmpList.FindAll(tmp => tmp.Equals(ListItem.OutputString));
                    if (duplicates.Count > 1)
                    {
                        new TraceEntry(TraceLevel.Info, _name, "Error Filtering Barcode: Same barcode satisfies multiple filters");
                        message = "Same barcode satisfies multiple filters!\nOffending Barcode: " + ListItem.OutputString +
                                    "\nBarcode: " + message;
                        return true;
                    }
                }
                //Append to output
                sb.Append(ListItem.OutputString);
                sb.Append(_delimOut);
            }
            // Every accepted filter appends a delimiter, and at least one filter exists here, so
            // exactly one trailing delimOut is removed. Example: "A1 B2 " becomes "A1 B2".
            sb.Remove(sb.Length - 1, 1);    //Remove trailing _delimOut
            message = sb.ToString();
            return false;
        }

        #endregion
    }
    /// <summary>
    /// Class holds information for tagging a particular barcode
    /// </summary>
    public class FilterClass
    {
        /// <summary>
        /// String used to tag barcode
        /// </summary>
        private string _filterStr;
        /// <summary>
        /// Int is used to tag barcodes
        /// </summary>
        private int _filterInt;
        /// <summary>
        /// Determines what to tag barcode by
        /// </summary>
        private Filter _filterSettings;
        /// <summary>
        /// Output string assigned if filter is met
        /// </summary>
        private string _output;

        /// <summary>
        /// String used to tag barcode | Public parameter
        /// </summary>
        public string FilterStr
        {
            get { return _filterStr; }
            set { _filterStr = value; }
        }
        /// <summary>
        /// Int is used to tag barcode | Public parameter
        /// </summary>
        public int FilterInt
        {
            get { return _filterInt; }
            set { _filterInt = value; }
        }
        /// <summary>
        /// Determines what to tag barcode by | Public Parameter
        /// </summary>
        public Filter FilterSettings
        {
            get { return _filterSettings; }
            set { _filterSettings = value; }
        }
        /// <summary>
        /// Output string assigned if filter is met | Public Parameter
        /// </summary>
        public string OutputString
        {
            get { return _output; }
            set { _output = value; }
        }

        /// <summary>
        /// Constructor for Int Filters
        /// </summary>
        /// <param name="setting">Determines what to tag barcode by</param>
        /// <param name="i">Int to filter barcode by</param>
        public FilterClass(Filter setting, int i)
        {
            // Int filters leave FilterStr null; the prefix, postfix and pattern checks would throw
            // if given one of these.
            _filterInt = i;
            _filterStr = null;
            _filterSettings = setting;
            _output = null;
        }

        /// <summary>
        /// Constructor for string Filters
        /// </summary>
        /// <param name="setting">Determines what to tag barcode by</param>
        /// <param name="str">String to filter barcode</param>
        public FilterClass(Filter setting, string str)
        {
            _filterInt = 0;
            _filterStr = str;
            _filterSettings = setting;
            _output = null;
        }
    }
}

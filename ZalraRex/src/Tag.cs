using System;
using System.Linq;
using System.Diagnostics;
using System.Threading;
using System.ComponentModel;
namespace ZalraRex
{
    #region Tag

    /// <summary>
    /// Tag - Stores Info Associated with an A B CompactLogix Tag (PLC Variable).
    /// </summary>
    public class Tag
    {

        // Private Variables

        private int _handle;    // Stores CIP Connection Handle
        /// <summary>
        /// Raw names may contain bracket or period placeholders that EscapeRawTagName replaces; a
        /// name containing a comma can carry an address, read by GetAutomationDirectTagAddress.
        /// </summary>
        private string _name;   // CompactLogix PLC Tag Name
        /// <summary>
        /// Never null: the setter ignores null, and the first constructor starts with a plain
        /// object, which parses as neither on nor off.
        /// </summary>
        private object _value;  // Tag Value                              
        private Type _type;     // CIP Data Type

        // Events

        /// <summary>
        /// Tag event for update tags, detatch from controls in dispose       
        /// </summary>
        public event TagUpdateDelegate TagUpdateEvent;

        /// <summary>
        /// Tag Event, if Tag Value set to 1, NowOn is raised
        /// </summary>
        public event TagUpdateDelegate NowOn;

        /// <summary>
        /// Tag Event, if Tag Value set to 0, NowOff is raised (Reset)
        /// </summary>
        public event TagUpdateDelegate NowOff;


        /// <summary>
        /// Constructor for Tag, Value is set to a new empty object
        /// </summary>
        /// <param name="Name">Tag Name</param>                
        public Tag(int Handle, string Name)
        {
            _handle = Handle;
            _name = Name;
            _value = new object();
            // These two constructors record the CIP type as string whatever the value is; no
            // conversion follows from it.
            _type = typeof(string);

        }

        /// <summary>
        /// Constructor for Tag - Type is set to string (Note: conversion
        /// from string to numerical type is NOT performed automatically)
        /// </summary>
        /// <param name="Name">CompactLogix Tag Name</param>        
        public Tag(int Handle, string Name, object Value)
        {
            _handle = Handle;
            _name = Name;
            _value = Value;
            _type = typeof(string);

        }

        /// <summary>
        /// Constructor for Tag (Note: conversion
        /// from string to numerical type is NOT performed automatically)
        /// </summary>
        /// <param name="Name">CompactLogix Tag Name</param>        
        public Tag(int Handle, string Name, object Value, System.Type type)
        {
            _handle = Handle;
            _name = Name;
            _value = Value;
            _type = type;

        }

        public void RaiseTagUpdateEvent()
        {
            // TagUpdateEvent is raised on a thread-pool thread, so a handler that touches a
            // control must switch to the UI thread itself.
            ThreadPool.QueueUserWorkItem(new WaitCallback(TagUpdateEventBackgroundWorker));
        }

        private void TagUpdateEventBackgroundWorker(object data)
        {
            TagUpdateDelegate handler = TagUpdateEvent;
            if (handler != null) handler(this);
        }




        #region Properties

        /// <summary>
        /// CompactLogix PLC Tag Handle
        /// </summary>
        [Browsable(false)]
        public int Handle
        {
            get
            {
                return _handle;
            }
            set
            {
                _handle = value;
            }
        }

        /// <summary>
        /// Tag Name
        /// </summary>
        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
            }
        }

        /// <summary>
        /// Tag's Value
        /// </summary>
        public object Value
        {
            get
            {
                return _value;
            }
            set
            {
                // A null value is ignored, so the stored value cannot become null.
                if (value == null) return;
                object oldValue = _value;

                // The new value is stored before any event fires, so handlers read the new value.
                _value = value;

                // Equals compares the runtime types too, so boxed 1 and "1" count as different and
                // the events fire.
                if (!oldValue.Equals(value))
                {
                    new TraceEntry(String.Format("Changing Tag {0} from {1} to {2}", _name, oldValue, value),
                                   System.Diagnostics.TraceLevel.Info, "Tag Info");

                    this.RaiseTagUpdateEvent();

                    bool result;
                    // Boolean text is tried first; otherwise a number raises NowOn only for 1 and
                    // NowOff for any other number, such as 0 or 2.
                    if (Boolean.TryParse(this._value.ToString(), out result))
                    {
                        if (result)
                        {
                            // NowOn and NowOff run on the caller's thread, unlike TagUpdateEvent.
                            if (NowOn != null) NowOn(this);
                        }
                        else
                        {
                            if (NowOff != null) NowOff(this);
                        }
                    }
                    else
                    {
                        int number;
                        if (Int32.TryParse(this._value.ToString(), out number))
                        {
                            if (number == 1)
                            {
                                if (NowOn != null) NowOn(this);
                            }
                            else
                            {
                                if (NowOff != null) NowOff(this);
                            }
                            
                        }

                    }
                }
            }
        }

        /// <summary>
        /// Tag On/Off property
        /// </summary>
        [Browsable(false)]
        public bool On
        {
            get
            {
                int i_result;
                // Integer text is tried first, so "1" is on; text that is neither a number nor a
                // Boolean counts as not on.
                if (Int32.TryParse(this._value.ToString(), out i_result))
                {
                    return (i_result == 1) ? true : false;
                }
                else
                {

                    bool b_result;
                    if (Boolean.TryParse(this._value.ToString(), out b_result))
                    {
                        return b_result;
                    }
                    else
                    {
                        return false;
                    }

                }
            }
            set
            {
                // Assigning a bool stores the boxed bool, so a value that was 1 becomes true and
                // the change events fire.
                this.Value = value;
            }
        }

        /// <summary>
        /// Tag Off property, true when the value is 0 (off)
        /// </summary>
        [Browsable(false)]
        public bool Off
        {
            get
            {
                int i_result;
                // Off is not always the inverse of On: a value such as 2 or "abc" reads false for
                // both.
                if (Int32.TryParse(this._value.ToString(), out i_result))
                {
                    return (i_result == 0) ? true : false;
                }
                else
                {

                    bool b_result;
                    if (Boolean.TryParse(this._value.ToString(), out b_result))
                    {
                        return !b_result;
                    }
                    else
                    {
                        return false;
                    }

                }
            }
            set
            {
                // Off = true stores false, which turns the tag off.
                this.Value = !value;
            }
        }      

        /// <summary>
        /// CIP Data Type
        /// </summary>
        public Type CIPType
        {
            get
            {
                return _type;
            }
            set
            {
                _type = value;
            }
        }


        #endregion Properties

        #region Utility Methods

        public static string EscapeRawTagName(string rawName)
        {
            string name = rawName;
            // Turns the placeholder words back into bracket and period characters, for example
            // "A__LBRKT__0__RBRKT__" becomes "A[0]".
            name = name.Replace("__LBRKT__", "[");
            name = name.Replace("__RBRKT__", "]");
            name = name.Replace("__PRD__", ".");                      
            return name;
        }

        public static string GetAutomationDirectTagAddress(Tag tag)
        {
            string name = tag.Name;

            // The address is returned only when the name has exactly one comma: "X,V2000" gives
            // "V2000", while no comma or more than one gives "".
            string[] splits = name.Split(",".ToCharArray());

            return (splits.Length == 2) ? splits[1] : "";
        }

        public string AutomationDirectTagAddress()
        {
            return GetAutomationDirectTagAddress(this);
        }
        
        public string ADTagAddress() {
            return AutomationDirectTagAddress();
        }
        #endregion Utility Methods
    }

    #endregion
}

using MetroFramework;
using MetroFramework.Controls;
using MetroFramework.Fonts;
using MetroFramework.Forms;
using RenleTro.Zalrero.Core;
using System;
using System.Text;
using System.Threading;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Diagnostics;
using System.Windows.Forms;

namespace AlbeRia
{
    /// <summary>
    /// Controls the code that will cycle through the forms of the project. This class holds state between forms and facilitates communication
    /// </summary>
    public static class ProgramControlGlobal
    {
        /// <summary>
        /// Holds the current status of the entire application to be accessed by the control class
        /// </summary>
        public static ApplicationState GlobalState = new ApplicationState();

        /// <summary>
        /// The IO System: the reader, tag control, GPS, Core, map, boat tracker and internet monitor.
        /// </summary>
        public static IOContainer IOSystem;

        /// <summary>
        /// Stores the flag that indicates the application is closing
        /// </summary>
        public static bool ShutdownFlag;

        /// <summary>
        /// The form of navigated by the NavigateToForm function
        /// </summary>
        static MetroForm s_navigatedForm;

        //Sets up the event that blocks the NavigateToForm function
        static AutoResetEvent s_mutex;
        /// <summary>
        /// Set only by ShowTouchKeyboard.
        /// </summary>
        static Process s_onScreenKeyboardProcess;

        /// <summary>
        /// Hides one form, shows another and waits until the shown form is hidden or closed
        /// </summary>
        /// <param name="from">Form to hide</param>
        /// <param name="to">Form to display</param>
        public static void NavigateToForm(MetroForm from, MetroForm to)
        {
            // Hides the caller before the target form is shown, so only one screen is visible at a
            // time.
            MetroForm previousForm = s_navigatedForm;
            s_navigatedForm = null;
            from.Hide();

            // The target form picks up the current application style and theme each time it is
            // shown.
            SetStyleAndThemeFromAppData(to);

            // One AutoResetEvent is shared by every navigation, so only one navigated form can be
            // waited on at a time.
            if (s_mutex == null)
            {
                s_mutex = new AutoResetEvent(false);
            }
            s_navigatedForm = to;
            // Handlers are added on every call and removed only when they fire, so they must
            // detach themselves.
            to.VisibleChanged += To_VisibleChanged;
            to.FormClosing += To_FormClosing;
            to.Show();

            // Waits in 50 ms slices and pumps messages between them, so the UI thread keeps
            // handling input while this call blocks.
            while (!s_mutex.WaitOne(50))
            {
                Application.DoEvents();
                // On shutdown both forms are closed and the caller is not shown again.
                if (ShutdownFlag)
                {
                    if (from != null)
                    {
                        from.Close();
                    }
                    if (to != null)
                    {
                        to.Close();
                    }

                    return;
                }
            }

            s_navigatedForm = previousForm;

            // The style and theme are applied again in case they changed while the other form was
            // open.
            SetStyleAndThemeFromAppData(from);
            from.Show();
         }

        private static void To_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (s_navigatedForm != null)
            {
                s_navigatedForm.FormClosing -= To_FormClosing;
            }

            // Closing the navigated form releases the wait and also marks the whole application as
            // shutting down.
            s_mutex.Set();
            ShutdownFlag = true;
        }

        private static void To_VisibleChanged(object sender, EventArgs e)
        {
            if (s_navigatedForm == null)
            {
                return;
            }

            // Only hiding releases the wait; becoming visible does nothing.
            if (!s_navigatedForm.Visible)
            {
                s_navigatedForm.VisibleChanged -= To_VisibleChanged;
                s_mutex.Set();
            }
        }

        /// <summary>
        /// Center a control on the form based on type
        /// </summary>
        /// <param name="form">The form to center the control in</param>
        /// <param name="control">The control to center</param>
        /// <param name="centerType">Center the control horizontal, vertical or both</param>
        public static void CenterControlInForm(MetroForm form, System.Windows.Forms.Control control, CenterType centerType)
        {

            if (centerType == CenterType.Horizontal || centerType == CenterType.HorizontalAndVertical)
            {
                // A control wider than the client area gets a negative Left; integer division
                // rounds toward zero, e.g. (801 - 200) / 2 = 300.
                control.Left = (form.ClientSize.Width - control.Width) / 2;

            }
            if (centerType == CenterType.Vertical || centerType == CenterType.HorizontalAndVertical)
            {
                control.Top = (form.ClientSize.Height - control.Height) / 2;
            }

        }

        /// <summary>
        /// Center a form in another form based on type
        /// </summary>
        /// <param name="parent">The form to center the child in</param>
        /// <param name="child">The form to center</param>
        /// <param name="centerType">Center the form horizontal, vertical or both</param>
        public static void CenterFormInForm(MetroForm parent, MetroForm child, CenterType centerType)
        {

            if (centerType == CenterType.Horizontal || centerType == CenterType.HorizontalAndVertical)
            {
                // Child coordinates are set from the parent's client size only, so they are only
                // centered when both share the same origin.
                child.Left = (parent.ClientSize.Width - child.Width) / 2;
            }

            if (centerType == CenterType.Vertical || centerType == CenterType.HorizontalAndVertical)
            {
                child.Top = (parent.ClientSize.Height - child.Height) / 2;
            }
        }

        /// <summary>
        /// The object parameter matches the WaitCallback and TimerCallback signature.
        /// </summary>
        static void ShowTouchKeyboard(object state)
        {
            // Fixed install path; Process.Start throws if TabTip.exe is not there.
            var programPath = @"C:\Program Files\Common Files\Microsoft Shared\ink";
            var tabTipPath = Path.Combine(programPath, "TabTip.exe");
            s_onScreenKeyboardProcess = Process.Start(tabTipPath);
        }

        //writes the boat's info onto the info panel on the home page
        public static string GenerateBoatMarkerInfoWindowString(string pinName, Asset asset)
        {
            // Builds HTML for a map info window: a heading with the pin name, then one monospace
            // line per field.
            var builder = new StringBuilder();

            List<Tuple<string, string>> dataValues = new List<Tuple<string, string>>();

            dataValues.Add(new Tuple<string, string>("Load Number", asset.LoadNumber));
            dataValues.Add(new Tuple<string, string>("Load Status", asset.LoadStatus));
            dataValues.Add(new Tuple<string, string>("Tag Type", asset.TagType.ToString()));
            dataValues.Add(new Tuple<string, string>("Create Date", asset.CreateDate.ToString()));
            dataValues.Add(new Tuple<string, string>("HIN#", asset.AssetId.ToString()));
            dataValues.Add(new Tuple<string, string>("Last Seen Station", asset.LastSeenStation.ToString()));
            dataValues.Add(new Tuple<string, string>("Last Seen Time", asset.LastSeen.ToString()));
            dataValues.Add(new Tuple<string, string>("Latitude", asset.Latitude.ToString()));
            dataValues.Add(new Tuple<string, string>("Longitude", asset.Longitude.ToString()));
            dataValues.Add(new Tuple<string, string>("Location", asset.Location.ToString()));
            dataValues.Add(new Tuple<string, string>("Dealer", asset.Dealer.ToString()));
            // Each value is converted with ToString, so a null field such as Dealer throws
            // NullReferenceException instead of showing a blank.
            dataValues.Add(new Tuple<string, string>("Description", asset.Description.ToString()));
            dataValues.Add(new Tuple<string, string>("Tag Status", asset.Status.ToString()));
            dataValues.Add(new Tuple<string, string>("Model", asset.Model.ToString()));
            dataValues.Add(new Tuple<string, string>("Destination", asset.Destination.ToString()));
            dataValues.Add(new Tuple<string, string>("Production Number", asset.ProductionNbr.ToString()));
            dataValues.Add(new Tuple<string, string>("Forklift", asset.Forklift.ToString()));
            dataValues.Add(new Tuple<string, string>("Load Date", asset.LoadDate.ToString()));
            dataValues.Add(new Tuple<string, string>("Time Stamp", asset.TimeStamp.ToString()));

            // keyLength is the longest label, which is "Production Number" with 17 characters.
            int keyLength = 0;

            foreach (Tuple<string, string> val in dataValues)
            {
                if (val.Item1.Length > keyLength)
                {
                    keyLength = val.Item1.Length;
                }
            }

            builder.Append("<h3>" + WebUtility.HtmlEncode(pinName) + "</h3>");

            foreach (Tuple<string, string> pair in dataValues)
            {
                // Pads shorter labels so values line up, e.g. "HIN#" (4 chars) gets 13 extra
                // spaces.
                int difference = keyLength - pair.Item1.Length;
                // Labels, values and the pin name are HTML-encoded so their text cannot add markup
                // to the info window.
                builder.Append("<p style='font-family: monospace'><b>" + WebUtility.HtmlEncode(pair.Item1) + ":</b>" + GetSpaces(difference) + " " + WebUtility.HtmlEncode(pair.Item2) + "</p>");
            }

            return builder.ToString();
        }

        //makes space for alignment
        static string GetSpaces(int howMany)
        {
            StringBuilder builder = new StringBuilder();
            for (int i = 0; i < howMany; i++)
            {
                // Each space is a non-breaking entity, because the browser would collapse plain
                // spaces and lose the alignment.
                builder.Append("&nbsp");
            }
            return builder.ToString();
        }

        public static bool CheckExit(IWin32Window window, string message = "")
        {
            return true;
        }

        /// <summary>
        /// Sets the MetroThemeStyle value for the control and if it is a container it\'s child controls as well
        /// </summary>
        /// <param name="control">The component to set</param>
        /// <param name="theme">The theme to set</param>
        public static void SetTheme(System.Windows.Forms.Control control, MetroThemeStyle theme)
        {
            // Children are handled before the control itself, so the whole tree is updated depth
            // first.
            if (control.Controls != null)
            {
                foreach (System.Windows.Forms.Control child in control.Controls)
                {
                    if (child != null)
                    {
                        SetTheme(child, theme);
                    }

                }
            }

            // Properties are found by name through reflection, so any control with a Theme or
            // MetroTheme property is updated; SetValue throws if that property's type does not
            // accept MetroThemeStyle.
            if (HasProperty(control, "Theme"))
            {
                control.GetType().GetProperty("Theme").SetValue(control, theme);
            }

            if (HasProperty(control, "MetroTheme"))
            {
                control.GetType().GetProperty("MetroTheme").SetValue(control, theme);
            }

        }

        /// <summary>
        /// Sets the MetroColorStyle value for the control and if it is a container it\'s child controls as well
        /// </summary>
        /// <param name="control">The component to set</param>
        /// <param name="style">The style to set</param>
        public static void SetStyle(System.Windows.Forms.Control control, MetroColorStyle style)
        {
            if (control.Controls != null)
            {
                foreach (System.Windows.Forms.Control child in control.Controls)
                {
                    if (child != null)
                    {
                        SetStyle(child, style);
                    }

                }
            }

            // Style and ColorStyle are set the same way, by name, so their property types must
            // accept MetroColorStyle.
            if (HasProperty(control, "Style"))
            {
                control.GetType().GetProperty("Style").SetValue(control, style);
            }

            if (HasProperty(control, "ColorStyle"))
            {
                control.GetType().GetProperty("ColorStyle").SetValue(control, style);
            }

        }

        /// <summary>
        /// Takes the application's style and theme settings from application data and sets them to <paramref name="control"/>
        /// </summary>
        /// <param name="control">The component to set</param>
        public static void SetStyleAndThemeFromAppData(System.Windows.Forms.Control control)
        {
            // Style is applied before theme on the whole control tree.
            SetStyle(control, ApplicationData.Style);
            SetTheme(control, ApplicationData.Theme);
        }

        /// <summary>
        /// Determines if a property exists on a component
        /// </summary>
        /// <param name="objectToCheck">Component to check for property</param>
        /// <param name="propertyName">Property to check for</param>
        /// <returns>True if it has the property, false otherwise.</returns>
        public static bool HasProperty(object objectToCheck, string propertyName)
        {
            var type = objectToCheck.GetType();
            // Type.GetProperty throws AmbiguousMatchException if more than one public property has
            // this name, for example when a derived class hides it with new.
            return type.GetProperty(propertyName) != null;
        }

        /// <summary>
        /// This stores how to center controls in the Form class
        /// </summary>
        public enum CenterType
        {
            /// <summary>
            /// Horizontal is 0, so a default CenterType value centers horizontally only.
            /// </summary>
            Horizontal = 0,
            Vertical,
            HorizontalAndVertical
        }
    }
}

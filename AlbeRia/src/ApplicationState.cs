using System;
using System.IO;
using System.Xml.Serialization;

namespace AlbeRia
{
    /// <summary>
    /// The state of the running application that is kept between forms and saved to, or loaded from,
    /// an XML file (AppConfig.ApplicationStateFileName).
    /// </summary>
    public class ApplicationState
    {
        public enum PriviledgeLevel
        {
            Operator = 0,
            Admin
        }

        /// <summary>
        /// The level of the user logged in; every session starts as an operator.
        /// </summary>
        public PriviledgeLevel UserLevel { get; set; } = PriviledgeLevel.Operator;

        /// <summary>
        /// Writes this state to <paramref name="filePath"/>; on failure returns false with the reason in
        /// <paramref name="errorMessage"/>.
        /// </summary>
        public bool SaveToFile(string filePath, ref string errorMessage)
        {
            try
            {
                using (StreamWriter writer = new StreamWriter(filePath))
                {
                    new XmlSerializer(typeof(ApplicationState)).Serialize(writer, this);
                }
                return true;
            }
            catch (Exception ex)
            {
                errorMessage = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// Reads a state saved by SaveToFile; returns null with the reason in <paramref name="errorMessage"/>
        /// when the file can't be read.
        /// </summary>
        public static ApplicationState LoadFromFile(string filePath, ref string errorMessage)
        {
            try
            {
                using (StreamReader reader = new StreamReader(filePath))
                {
                    return (ApplicationState)new XmlSerializer(typeof(ApplicationState)).Deserialize(reader);
                }
            }
            catch (Exception ex)
            {
                errorMessage = ex.InnerException?.Message ?? ex.Message;
                return null;
            }
        }
    }
}

/*
 * Wraps System.IO calls that list, create, copy, move and delete files in flat folders, searching
 * only the top level of each folder. Most methods first check that the folders exist, then rethrow
 * any failure as a plain Exception whose message is an operation prefix plus the original message.
 * The name-based Copy and Move overloads append the shared static Extension to a bare file name,
 * so Extension must be set before they are called. GetAllFiles takes its extension as a parameter
 * and returns names with that text removed, which can be passed back to those overloads when the
 * same Extension is set.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace ZalraRex
{
    //Handles basic utility file stuff
    public static class FileManager
    {
        /// <summary>
        /// Backing store for Extension, shared by every caller in the process; while it is null,
        /// string.Format adds nothing to the built paths.
        /// </summary>
        private static string _extension;

        /// <summary>
        /// Example: with extension ".csv", a folder holding "a.csv" and "b.txt" gives ["a"].
        /// </summary>
        public static List<string> GetAllFiles(string path, string extension)
        {
            try
            {
                List<string> fileNames = new List<string>();

                //Validate the destination folder
                if (!Directory.Exists(path))
                    throw new Exception("Destination Directory does not exist!");
                //Get all the files with the extension
                string[] filesInSource = Directory.GetFiles(path, "*" + extension, SearchOption.TopDirectoryOnly);
                foreach (string file in filesInSource)                
                {
                    // Replace removes every occurrence of the extension text, not only the
                    // trailing one, so "x.csv.csv" becomes "x".
                    fileNames.Add(Path.GetFileName(file).Replace(extension, ""));                    
                }
                return fileNames;
            }
            catch (Exception ex)
            {
                // Wrapping keeps only the original message after the prefix; the original
                // exception type and stack are not carried over.
                throw new Exception("Error getting files: " + ex.Message);
            }
        }

        public static void CreateFile(string path)
        {
            try
            {
                // An existing file is left untouched; Dispose closes the stream that File.Create
                // opens, so the new empty file is not held open.
                if (!File.Exists(path))                                    
                    File.Create(path).Dispose();               
            }
            catch (Exception ex)
            {
                throw new Exception("Error creating file: " + ex.Message);
            }
        }

        /// <summary>
        /// There is no existence check or wrapping here, so a missing folder or a locked file
        /// raises the raw IO exception and stops the loop.
        /// </summary>
        public static void DeleteOldFiles(string path, int numberOfDaysToKeepFiles)
        {
            var today = DateTime.Now;

            //Get all the files we want to check
            string[] filesInSource = Directory.GetFiles(path, "*", SearchOption.TopDirectoryOnly);
            foreach(string file in filesInSource)
            {
              // Days counts whole days only: a file created 2 days and 20 hours ago gives 2, so
              // with numberOfDaysToKeepFiles 3 it stays, while a value of 0 deletes every file.
              int fileAge = (today - File.GetCreationTime(file)).Days;
              
              //file is at least as old as the number of days to keep (it only ages from creation)
              if(fileAge >= numberOfDaysToKeepFiles)                                  
                  File.Delete(file);                
            }                 
        }

        //Moves all the files in a directory, whatever type of file
        public static void MoveAllFilesInDirectory(string SourcePath, string DestinationPath, string FileSearchPattern)
        {                        
            // The destination is checked before the source, so when both are missing the message
            // names the destination.
            try
            {
                //Validate the destination folder
                if (!Directory.Exists(DestinationPath))
                    throw new Exception("Destination Directory does not exist!");
                //Validate the source folder
                if (!Directory.Exists(SourcePath))
                    throw new Exception("Source Directory does not exist!");

                //Get all the files we want to move
                string[] filesInSource = Directory.GetFiles(SourcePath, FileSearchPattern, SearchOption.TopDirectoryOnly);
                foreach (string file in filesInSource)
                {
                    string fileDestination = Path.Combine(DestinationPath, Path.GetFileName(file));
                    // File.Move does not overwrite, so a same-named file at the destination raises
                    // an error, and files already moved stay moved.
                    File.Move(file, fileDestination);
                }                
            }
            catch (Exception ex)
            {
                throw new Exception("Error Moving Local File: " + ex.Message);
            }               
        }

        //Copies all the files in a directory, whatever type of file
        public static void CopyAllFilesInDirectory(string SourcePath, string DestinationPath, string FileSearchPattern)
        {
            try
            {
                //Validate the destination folder
                if (!Directory.Exists(DestinationPath))
                    throw new Exception("Destination Directory does not exist!");
                //Validate the source folder
                if (!Directory.Exists(SourcePath))
                    throw new Exception("Source Directory does not exist!");

                //Get all the files we want to copy
                string[] filesInSource = Directory.GetFiles(SourcePath, FileSearchPattern, SearchOption.TopDirectoryOnly);
                foreach (string file in filesInSource)
                {
                    string fileDestination = Path.Combine(DestinationPath, Path.GetFileName(file));
                    // Unlike the move, copying passes overwrite true and replaces any same-named
                    // file at the destination.
                    File.Copy(file, fileDestination, true);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Error Copying File: " + ex.Message);
            }
        }

        //Copies a file from one path to another
        public static void Copy(string FileName, string SourcePath, string DestinationPath)
        {
            try
            {
                //Validate the destination folder
                if(!Directory.Exists(DestinationPath))                
                    throw new Exception("Destination Directory does not exist!");
                //Validate the source folder
                if (!Directory.Exists(SourcePath))
                    throw new Exception("Source Directory does not exist!");

                // Example: SourcePath C:\in, FileName "log" and Extension ".txt" give
                // C:\in\log.txt; the destination uses the same name and extension.
                string filePath = string.Format("{0}{1}", Path.Combine(SourcePath, FileName), _extension);
                string destinationFile = string.Format("{0}{1}", Path.Combine(DestinationPath, FileName), _extension);

                if (!File.Exists(filePath))
                    throw new Exception("Source File does not exist!");               
            
                File.Copy(filePath, destinationFile, true);            
            }
            catch (Exception ex)
            {
                throw new Exception("Error Copying File: " + ex.Message);
            }
        }

        //Copies the file
        public static void Copy(string SourceFile, string DestinationFile)
        {
            try
            {
                if (!File.Exists(SourceFile))
                    throw new Exception("Source File does not exist!");

                // Takes full paths and ignores Extension; the destination folder is not checked,
                // so a missing one shows up as the wrapped copy error.
                File.Copy(SourceFile, DestinationFile, true);
            }
            catch (Exception ex)
            {
                throw new Exception("Error Copying File: " + ex.Message);
            }
        }

        public static void Move(string FileName, string SourcePath, string DestinationPath)
        {
            try
            {
                //Validate the destination folder
                if (!Directory.Exists(DestinationPath))
                    throw new Exception("Destination Directory does not exist!");
                //Validate the source folder
                if (!Directory.Exists(SourcePath))
                    throw new Exception("Source Directory does not exist!");

                string filePath = string.Format("{0}{1}", Path.Combine(SourcePath, FileName), _extension);
                string destinationFile = string.Format("{0}{1}", Path.Combine(DestinationPath, FileName), _extension);

                if (!File.Exists(filePath))
                    throw new Exception("Source File does not exist!");

                // Builds its paths the same way as the name-based Copy but does not overwrite, so
                // an existing destination file makes the move fail.
                File.Move(filePath, destinationFile);                
            }
            catch (Exception ex)
            {
                throw new Exception("Error Moving Local File: " + ex.Message);
            }         
        }

        /// <summary>
        /// Read only by the name-based Copy and Move; GetAllFiles and the directory-wide methods
        /// take their own extension or search pattern.
        /// </summary>
        public static string Extension
        {
            get { return _extension; }
            set { _extension = value; }
        }
    }
}

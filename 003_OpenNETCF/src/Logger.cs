using System;
using System.IO;


    /// <summary>
    /// Levels are not cumulative: INFO, DEBUG and ERROR each write only their own messages, FINE
    /// writes all three, NONE writes nothing.
    /// </summary>
    public class Logger
    {
        private static string logPath = "Logs\\";
        private static string logFile = "log";
        private static LogLevel logLevel = LogLevel.NONE;
        static string sLogFormat;
        static string sErrorTime;

        static string appPath;

        public enum LogLevel
        {
            NONE = 0,
            INFO = 1,
            DEBUG = 2,
            ERROR = 3,
            FINE = 4
        }



        /// <summary>
        /// Values outside 0 to 4 give NONE.
        /// </summary>
        public static LogLevel getLoglevel(Int32 LogLevelValue)
        {
            switch (LogLevelValue)
            {
                case 0:
                    return LogLevel.NONE;
                case 1:
                    return LogLevel.INFO;
                case 2:
                    return LogLevel.DEBUG;
                case 3:
                    return LogLevel.ERROR;
                case 4:
                    return LogLevel.FINE;
            }
            return LogLevel.NONE;
        }


        public static LogLevel SelectedLogLevel
        {
            get
            {
                return logLevel;
            }
            set
            {
                logLevel = value;
            }
        }

        //create file

        static void CreateLogFiles()
        {


            // Built only when empty, so every later StartSession in the process writes this first
            // time again.
            sLogFormat = " <== " + DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToLongTimeString() + " ==> ";

            //this variable contains the time when error occuring - also name to the log file.
            string sYear = DateTime.Now.Year.ToString();
            string sMonth = DateTime.Now.Month.ToString("00");

            string sDay = DateTime.Now.Day.ToString("00");

            // Month and day are zero-padded: month 3 and day 7 add "0307". Fixed on first use, so
            // the file name does not change while the process runs.
            sErrorTime = sYear + sMonth + sDay;

            //set the path of the log file.


            string sPathName = Utility.GetApplicationPath() + logPath;

            //if the directory is not available create it.
            DirectoryInfo dirInfo = new DirectoryInfo(sPathName);
            if (!dirInfo.Exists)
            {
                //create a directory
                dirInfo.Create();
            }

            appPath = sPathName;

        }

        //This function needs to be called at the start of the Session
        public static void StartSession()
        {

            // With NONE, neither the folder nor the file is created.
            if (logLevel != LogLevel.NONE)
            {
                if (string.IsNullOrEmpty(sLogFormat) || string.IsNullOrEmpty(sErrorTime))
                {
                    CreateLogFiles();
                }
                WriteLog(sLogFormat);
            }
        }


        public static void DebugLog(string sErrMsg)
        {
            if (logLevel == LogLevel.DEBUG || logLevel == LogLevel.FINE)
            {
                WriteLog("Debug: " +sErrMsg);
            }
        }
        public static void ErrorLog(string sErrMsg)
        {
            if (logLevel == LogLevel.ERROR || logLevel == LogLevel.FINE)
            {
                WriteLog("Error: " + sErrMsg);
            }
        }

        public static void InfoLog(string sErrMsg)
        {
            if (logLevel == LogLevel.INFO || logLevel == LogLevel.FINE)
            {
                WriteLog("Info: " + sErrMsg);
            }
        }

        //common part
        private static void WriteLog(string sErrMsg)
        {
            
            if (string.IsNullOrEmpty(sLogFormat) || string.IsNullOrEmpty(sErrorTime))
            {
                CreateLogFiles();
            }
            // Appends one line and closes the file on every call.
            StreamWriter sw = new StreamWriter(appPath + logFile + sErrorTime + ".txt", true);
            sw.WriteLine(sErrMsg);

            sw.Flush();
            //close the file
            sw.Close();
        }
        public static void WriteToFile(string sErrMsg, string File)
        {

           
            // Overwrites File as given, regardless of log level and log folder.
            StreamWriter sw = new StreamWriter( File, false);



            sw.Write(sErrMsg);

            sw.Flush();
            //close the file
            sw.Close();
            
        }

    }

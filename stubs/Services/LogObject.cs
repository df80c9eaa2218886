// Stand-in for the logbook library (Interop.AgtLogObject) and the system data library's event enums
// (Interop.SystemDataAccess): entries go to the system log file and, where a file's log book is given,
// into that log book's run log.
using System;
using System.IO;
using System.Xml;
using Interop.AgtDataAccess;
using Interop.SystemDataAccess;

namespace Interop.SystemDataAccess
{
    public enum EventType
    {
        EventType_Information = 1,
        EventType_Warning = 2,
        EventType_Error = 3,
    }

    public enum Source
    {
        srcApplication = 1,
        CliFramework = 2,
        advExport = 3,
    }

    public enum Category
    {
        Category_Run = 1,
        Interactions = 2,
        advNotification = 3,
        catControl = 4,
        eLogVerification = 5,
    }

    public enum SubCategory
    {
        None = 0,
    }
}

namespace Interop.AgtLogObject
{
    /// <summary>Where an entry goes (flags): the system log file, the given file's log book, an instrument log file.</summary>
    [Flags]
    public enum LogBook
    {
        LogBookNone = 0,
        SystemLogBook = 1,
        LOGBOOK_Run_Log = 2,
        LOGBOOK_Both = SystemLogBook | LOGBOOK_Run_Log,
        LOGBOOK_Instrument_Log = 4,
    }

    public interface IEventLog
    {
        void AddLogItem(string description, int errorNumber = 0, int helpId = 0, string sourceName = "",
            EventType eventType = EventType.EventType_Information, Source source = Source.srcApplication,
            Category category = Category.Interactions, SubCategory subCategory = SubCategory.None,
            IDCStorage logBook = null, LogBook target = LogBook.LOGBOOK_Both);

        void AddLogItem2(string description, int errorNumber, int helpId, string sourceName, EventType eventType,
            Source source, Category category, SubCategory subCategory, IDCStorage logBook, LogBook target,
            int connectionHandle);
    }

    /// <summary>
    /// The application's event log. The system log is SystemLog.txt in the log folder, instrument logs are
    /// Instrument_&lt;connection&gt;.txt there; a file's log book gets a LogEntry element in its run log.
    /// </summary>
    public class EventLog : IEventLog
    {
        private readonly string folder;
        private readonly string userId;

        public EventLog(string logFolder, string currentUserId)
        {
            folder = logFolder;
            userId = currentUserId ?? "";
        }

        public string SystemLogFile { get { return Path.Combine(folder, "SystemLog.txt"); } }

        public void AddLogItem(string description, int errorNumber = 0, int helpId = 0, string sourceName = "",
            EventType eventType = EventType.EventType_Information, Source source = Source.srcApplication,
            Category category = Category.Interactions, SubCategory subCategory = SubCategory.None,
            IDCStorage logBook = null, LogBook target = LogBook.LOGBOOK_Both)
        {
            AddLogItem2(description, errorNumber, helpId, sourceName, eventType, source, category, subCategory, logBook, target, 0);
        }

        public void AddLogItem2(string description, int errorNumber, int helpId, string sourceName, EventType eventType,
            Source source, Category category, SubCategory subCategory, IDCStorage logBook, LogBook target,
            int connectionHandle)
        {
            DateTime now = DateTime.Now;
            string line = string.Join("\t", now.ToString("yyyy-MM-dd HH:mm:ss"), eventType, sourceName, source, category,
                (int)subCategory, errorNumber, userId, (description ?? "").Replace('\n', ' ').Replace('\r', ' '));
            if ((target & LogBook.SystemLogBook) != 0) Append(SystemLogFile, line);
            if ((target & LogBook.LOGBOOK_Instrument_Log) != 0)
                Append(Path.Combine(folder, "Instrument_" + connectionHandle + ".txt"), line);
            if ((target & LogBook.LOGBOOK_Run_Log) != 0 && logBook != null)
                AddToLogBook(logBook, now, description, errorNumber, sourceName, eventType, source, category, subCategory);
        }

        private void Append(string file, string line)
        {
            Directory.CreateDirectory(folder);
            File.AppendAllText(file, line + Environment.NewLine);
        }

        private void AddToLogBook(IDCStorage logBook, DateTime time, string description, int errorNumber, string sourceName,
            EventType eventType, Source source, Category category, SubCategory subCategory)
        {
            XmlNode node = XmlNodes.ToXmlNode(logBook.XMLDOMNode);
            XmlDocument doc = node.OwnerDocument;
            XmlNode runLog = node.FirstChild;
            while (runLog != null && runLog.NodeType != XmlNodeType.Element) runLog = runLog.NextSibling;
            if (runLog == null) runLog = node.AppendChild(doc.CreateElement("RunLog"));
            XmlElement entry = doc.CreateElement("LogEntry");
            entry.SetAttribute("Time", time.ToString("s"));
            entry.SetAttribute("User", userId);
            entry.SetAttribute("Type", eventType.ToString());
            entry.SetAttribute("Source", string.IsNullOrEmpty(sourceName) ? source.ToString() : sourceName);
            entry.SetAttribute("Category", category.ToString());
            entry.SetAttribute("SubCategory", ((int)subCategory).ToString());
            entry.SetAttribute("ErrorNumber", errorNumber.ToString());
            entry.InnerText = description ?? "";
            runLog.AppendChild(entry);
        }
    }
}

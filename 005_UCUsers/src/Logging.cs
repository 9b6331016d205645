using System;

namespace UCUsers
{
    /// <summary>
    /// Where a log message comes from; the debug window and the server log tell them apart.
    /// </summary>
    enum LogCategories
    {
        Engine,
        UC,
        AD,
        Exchange
    }

    /// <summary>
    /// A log message. Level bits: 1..3 detail, 128 also goes to the UC Server's log.
    /// </summary>
    class LogEventArgs : EventArgs
    {
        public string Message { get; set; }
        public int Level { get; set; }
        public LogCategories Category { get; set; }
        public DateTime Time { get; set; }

        public LogEventArgs(string message, int level, LogCategories category)
        {
            Message = message;
            Level = level;
            Category = category;
            Time = DateTime.Now;
        }
    }
}

// Stands in for the triggers of the TaskScheduler package (Trigger, TimeTrigger, DailyTrigger,
// RepetitionPattern): start time, repetition interval and day interval, and their text as the
// Windows Task Scheduler shows it.
using System;

namespace Microsoft.Win32.TaskScheduler
{
    public sealed class RepetitionPattern
    {
        public TimeSpan Interval { get; set; }
    }

    public abstract class Trigger
    {
        protected Trigger() { Enabled = true; Repetition = new RepetitionPattern(); }
        public bool Enabled { get; set; }
        public DateTime StartBoundary { get; set; }
        public RepetitionPattern Repetition { get; private set; }

        protected string RepetitionText()
        {
            return Repetition.Interval > TimeSpan.Zero
                ? " - After triggered, repeat every " + Repetition.Interval.TotalMinutes + " minutes indefinitely."
                : string.Empty;
        }
    }

    public sealed class TimeTrigger : Trigger
    {
        public override string ToString()
        {
            return "At " + StartBoundary.ToString("HH:mm") + " on " + StartBoundary.ToString("yyyy-MM-dd") + RepetitionText();
        }
    }

    public sealed class DailyTrigger : Trigger
    {
        public DailyTrigger() { DaysInterval = 1; }
        public short DaysInterval { get; set; }

        public override string ToString()
        {
            return "At " + StartBoundary.ToString("HH:mm") + (DaysInterval == 1 ? " every day" : " every " + DaysInterval + " days") + RepetitionText();
        }
    }
}

// Stands in for Microsoft.Win32.TaskScheduler.TaskDefinition of the TaskScheduler package and the
// parts of it that the settings tool sets (registration info, triggers, actions, settings,
// principal); it reads and writes Task Scheduler's task XML (schema 2004/02/mit/task).
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace Microsoft.Win32.TaskScheduler
{
    /// <summary>
    /// Builds and parses a Task Scheduler task document: ToXml writes the registration description,
    /// the triggers, the principal's run level, a few settings and the exec actions, and FromXml
    /// reads the same subset back, so this stub keeps no other part of a task definition.
    /// </summary>
    public enum TaskRunLevel { LUA = 0, Highest = 1 }

    public sealed class TaskDefinition
    {
        private static readonly XNamespace ns = "http://schemas.microsoft.com/windows/2004/02/mit/task";

        public TaskDefinition()
        {
            RegistrationInfo = new TaskRegistrationInfo();
            Triggers = new TriggerCollection();
            Actions = new ActionCollection();
            Settings = new TaskSettings();
            Principal = new TaskPrincipal();
        }

        public TaskRegistrationInfo RegistrationInfo { get; private set; }
        public TriggerCollection Triggers { get; private set; }
        public ActionCollection Actions { get; private set; }
        public TaskSettings Settings { get; private set; }
        public TaskPrincipal Principal { get; private set; }

        /// <summary>
        /// XmlText is read-only here, unlike the library's property, which can also be set to load
        /// a task from XML.
        /// </summary>
        public string XmlText { get { return ToXml().ToString(); } }

        private static string Date(DateTime d) { return d.ToString("yyyy-MM-ddTHH:mm:ss"); }

        internal XDocument ToXml()
        {
            // Any trigger that is not a DailyTrigger is written as a TimeTrigger, and only
            // ExecAction entries are written as actions.
            return new XDocument(new XElement(ns + "Task", new XAttribute("version", "1.2"),
                new XElement(ns + "RegistrationInfo", new XElement(ns + "Description", RegistrationInfo.Description)),
                new XElement(ns + "Triggers", Triggers.Select(t =>
                    t is DailyTrigger
                        ? new XElement(ns + "CalendarTrigger",
                            new XElement(ns + "StartBoundary", Date(t.StartBoundary)),
                            new XElement(ns + "Enabled", t.Enabled ? "true" : "false"),
                            new XElement(ns + "ScheduleByDay", new XElement(ns + "DaysInterval", ((DailyTrigger)t).DaysInterval)))
                        : new XElement(ns + "TimeTrigger",
                            t.Repetition.Interval > TimeSpan.Zero
                                ? new XElement(ns + "Repetition", new XElement(ns + "Interval", XmlConvert.ToString(t.Repetition.Interval)))
                                : null,
                            new XElement(ns + "StartBoundary", Date(t.StartBoundary)),
                            new XElement(ns + "Enabled", t.Enabled ? "true" : "false")))),
                new XElement(ns + "Principals", new XElement(ns + "Principal", new XAttribute("id", "Author"),
                    new XElement(ns + "RunLevel", Principal.RunLevel == TaskRunLevel.Highest ? "HighestAvailable" : "LeastPrivilege"))),
                new XElement(ns + "Settings",
                    new XElement(ns + "AllowStartOnDemand", Settings.AllowDemandStart ? "true" : "false"),
                    new XElement(ns + "StartWhenAvailable", Settings.StartWhenAvailable ? "true" : "false"),
                    new XElement(ns + "Enabled", Settings.Enabled ? "true" : "false"),
                    new XElement(ns + "WakeToRun", Settings.WakeToRun ? "true" : "false"),
                    new XElement(ns + "ExecutionTimeLimit", XmlConvert.ToString(Settings.ExecutionTimeLimit))),
                new XElement(ns + "Actions", new XAttribute("Context", "Author"), Actions.OfType<ExecAction>().Select(a =>
                    new XElement(ns + "Exec",
                        new XElement(ns + "Command", a.Path),
                        a.Arguments == null ? null : new XElement(ns + "Arguments", a.Arguments),
                        a.WorkingDirectory == null ? null : new XElement(ns + "WorkingDirectory", a.WorkingDirectory))))));
        }

        internal static TaskDefinition FromXml(XDocument doc)
        {
            Func<XElement, string, string> val = (e, name) => e == null || e.Element(ns + name) == null ? null : e.Element(ns + name).Value;
            var root = doc.Root;
            var td = new TaskDefinition();
            td.RegistrationInfo.Description = val(root.Element(ns + "RegistrationInfo"), "Description");
            foreach (var e in root.Element(ns + "Triggers").Elements())
            {
                Trigger t;
                if (e.Name == ns + "CalendarTrigger")
                    t = new DailyTrigger { DaysInterval = short.Parse(val(e.Element(ns + "ScheduleByDay"), "DaysInterval")) };
                else
                    t = new TimeTrigger();
                t.StartBoundary = DateTime.Parse(val(e, "StartBoundary"));
                t.Enabled = val(e, "Enabled") != "false";
                var interval = val(e.Element(ns + "Repetition"), "Interval");
                if (interval != null) t.Repetition.Interval = XmlConvert.ToTimeSpan(interval);
                td.Triggers.Add(t);
            }
            foreach (var e in root.Element(ns + "Actions").Elements(ns + "Exec"))
                td.Actions.Add(new ExecAction(val(e, "Command"), val(e, "Arguments"), val(e, "WorkingDirectory")));
            var s = root.Element(ns + "Settings");
            td.Settings.AllowDemandStart = val(s, "AllowStartOnDemand") == "true";
            td.Settings.StartWhenAvailable = val(s, "StartWhenAvailable") == "true";
            td.Settings.Enabled = val(s, "Enabled") != "false";
            td.Settings.WakeToRun = val(s, "WakeToRun") == "true";
            td.Settings.ExecutionTimeLimit = XmlConvert.ToTimeSpan(val(s, "ExecutionTimeLimit"));
            var p = root.Element(ns + "Principals").Element(ns + "Principal");
            td.Principal.RunLevel = val(p, "RunLevel") == "HighestAvailable" ? TaskRunLevel.Highest : TaskRunLevel.LUA;
            return td;
        }
    }

    public sealed class TaskRegistrationInfo { public string Description { get; set; } }

    public sealed class TaskSettings
    {
        public TaskSettings() { Enabled = true; AllowDemandStart = true; ExecutionTimeLimit = TimeSpan.FromDays(3); }
        public bool Enabled { get; set; }
        public bool WakeToRun { get; set; }
        public TimeSpan ExecutionTimeLimit { get; set; }
        public bool StartWhenAvailable { get; set; }
        public bool AllowDemandStart { get; set; }
    }

    public sealed class TaskPrincipal { public TaskRunLevel RunLevel { get; set; } }

    public sealed class TriggerCollection : Collection<Trigger> { }

    public sealed class ActionCollection : Collection<Action> { }

    public abstract class Action { }

    public sealed class ExecAction : Action
    {
        public ExecAction(string path, string arguments = null, string workingDirectory = null)
        {
            Path = path; Arguments = arguments; WorkingDirectory = workingDirectory;
        }
        public string Path { get; set; }
        public string Arguments { get; set; }
        public string WorkingDirectory { get; set; }
    }
}

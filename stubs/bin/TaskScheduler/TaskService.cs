// Stands in for Microsoft.Win32.TaskScheduler.TaskService, TaskFolder and Task of the TaskScheduler
// package, whose Windows Task Scheduler (COM) is not here. As Windows keeps each registered task as
// an XML file in System32\Tasks, this keeps one XML file per task (Task Scheduler's task schema) in
// TaskService.TasksFolder: the user's local application data, TaskScheduler\Tasks.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.Win32.TaskScheduler
{
    public sealed class TaskService : IDisposable
    {
        public static string TasksFolder
        {
            get { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TaskScheduler", "Tasks"); }
        }

        public TaskFolder RootFolder { get { return GetFolder("\\"); } }

        // "\" is the root folder; "\a\b" a subfolder of it.
        public TaskFolder GetFolder(string folderName)
        {
            var parts = folderName.Split(new[] { '\\' }, StringSplitOptions.RemoveEmptyEntries);
            return new TaskFolder(Path.Combine(new[] { TasksFolder }.Concat(parts).ToArray()));
        }

        public TaskDefinition NewTask() { return new TaskDefinition(); }

        // The Windows console is not here: lists the registered tasks and their triggers instead.
        public void StartSystemTaskSchedulerManager()
        {
            foreach (var task in RootFolder.Tasks)
                Console.WriteLine(task.Name + ": " + string.Join("; ", task.Definition.Triggers.Select(t => t.ToString())));
        }

        public void Dispose() { }
    }

    public sealed class TaskFolder
    {
        private readonly string dir;
        internal TaskFolder(string dir) { this.dir = dir; }

        public IEnumerable<Task> Tasks
        {
            get
            {
                if (!Directory.Exists(dir)) return new List<Task>();
                return Directory.GetFiles(dir).OrderBy(f => f)
                    .Select(f => new Task(Path.GetFileName(f), TaskDefinition.FromXml(XDocument.Load(f)))).ToList();
            }
        }

        // Creates or replaces the task's file.
        public Task RegisterTaskDefinition(string path, TaskDefinition definition)
        {
            Directory.CreateDirectory(dir);
            definition.ToXml().Save(Path.Combine(dir, path));
            return new Task(path, definition);
        }
    }

    public sealed class Task
    {
        internal Task(string name, TaskDefinition definition) { Name = name; Definition = definition; }
        public string Name { get; private set; }
        public TaskDefinition Definition { get; private set; }
    }
}

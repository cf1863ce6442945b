/*
 * Event data that wraps a list of tasks, stored as the reference the caller passed in.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.ArchiveTableChoice
{
    public class TaskListEventArgs : EventArgs
    {
        public List<Task> TaskList;

        public TaskListEventArgs(List<Task> tasks)
        {
            this.TaskList = tasks;
        }
    }
}

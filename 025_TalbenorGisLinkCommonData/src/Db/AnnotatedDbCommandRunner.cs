/*
 * Executes a queue of annotated database commands in order and reports each command's annotation,
 * with a success or failure message, through an IProgress<string>. Run opens each command's
 * connection when it differs from the previous one, closing the earlier one first, so consecutive
 * commands that share a connection reuse one open session. The last connection is closed and
 * Finish is raised even if an exception escapes.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Linq;
using System.Text;
using Talbenor.GisLink.Common.Utility;
using Talbenor.GisLink.Common.Utility.Misc;

namespace Talbenor.GisLink.Common.Data.Db
{
    public class AnnotatedDbCommandRunner
    {
        public int Count
        {
            get
            {
                return Commands.Count;
            }
        }

        public Queue<AnnotatedDbCommand> Commands { get; set; }

        public event EventHandler Init;

        public event EventHandler Finish;

        public AnnotatedDbCommandRunner(Queue<AnnotatedDbCommand> q)
        {
            this.Commands = q;
        }

        public void Run(IProgress<string> progress)
        {
            DbConnection conn = null;

            try
            {
                Init.SafeInvoke(this);

                // Enumerates without dequeuing, so Count is unchanged after a run.
                foreach (AnnotatedDbCommand command in this.Commands)
                {
                    // This is a reference comparison: only a different connection object causes a
                    // close and reopen.
                    if (conn != command.Command.Connection)
                    {
                        if (conn != null && conn.State != ConnectionState.Closed)
                        {
                            conn.Close();
                        }

                        conn = command.Command.Connection;
                        conn.Open();
                    }

                    HandleCommand(progress, command);
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed)
                {
                    conn.Close();
                }
                Finish.SafeInvoke(this);
            }
        }

        public virtual void HandleCommand(IProgress<string> progress, AnnotatedDbCommand command)
        {
            StringBuilder sb = new StringBuilder(command.Annotation);
            
            try
            {
                // Exceptions from execution are caught here, so a failing command is reported and
                // the loop moves on to the next one.
                command.Command.ExecuteNonQuery();
                sb.Append(" Success ");
            }
            catch(Exception e)
            {
                sb.Append(" Failure: ");
                sb.Append(e.Message);
            }

            progress.Report(sb.ToString());   
        }
    }
}

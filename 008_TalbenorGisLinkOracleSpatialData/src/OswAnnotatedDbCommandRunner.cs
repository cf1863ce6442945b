/*
 * Runs each queued annotated database command for the base runner: it reports the command's
 * annotation, executes it, then reports a one-line Success or Failure message. Exceptions are
 * caught here, so a failing command is reported and does not stop the caller. Two known Oracle
 * error texts are matched without regard to case and replaced by short explanations, and any other
 * error keeps its raw message.
 */
using Talbenor.GisLink.Common.Data.Db;
using System;
using System.Collections.Generic;
using System.Text;

namespace Talbenor.GisLink.OracleSpatialDataWarehouse
{
  internal class OswAnnotatedDbCommandRunner : AnnotatedDbCommandRunner
  {
    public OswAnnotatedDbCommandRunner(Queue<AnnotatedDbCommand> q)
      : base(q)
    { }

    public override void HandleCommand(IProgress<string> progress, AnnotatedDbCommand command)
    {
      var result = new StringBuilder();
      string extraComment = null;

      try
      {
        // Each command produces two reports, the annotation and the result, which is why the
        // progress controller sets Steps to twice the queue length.
        progress.Report(command.Annotation);
        command.Command.ExecuteNonQuery();
        result.Append("Success ");
      }
      catch (Exception e)
      {
        result.Append("Failure: ");

        if (e.Message.ToUpper().Contains("INVALID IDENTIFIER"))
        {
          extraComment = "Table not loaded by Talbenor MasterMap Loader.";
        }
        else if (e.Message.ToUpper().Contains("SINGLE-ROW SUBQUERY RETURNS MORE THAN ONE ROW"))
        {
          extraComment = "Text points previously converted to lines.";
        }
        else
        {
          extraComment = e.Message;
        }

        if (extraComment != null)
        {
          result.Append(extraComment);
        }
      }

      progress.Report(result.ToString());
    }
  }
}

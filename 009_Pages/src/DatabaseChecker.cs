using System;
using System.Data.Common;
using System.Windows;

public sealed class DatabaseChecker
{
    protected DbConnection connection;

    /// <summary>
    /// Throws an exception whose message comes from StringResolver instead of returning a
    /// connection.
    /// </summary>
    public DbConnection GetDbConnection()
    {
        throw new Exception(StringResolver.LookupString(778003653));
    }

    public bool TestConnection()
    {
        var result = false;
        // Any exception from getting, opening or closing the connection is shown in a warning box
        // titled with the assembly name, and false is returned.
        try
        {
            var conn = GetDbConnection();
            conn.Open();
            conn.Close();

            result = true;
        }
        catch (Exception ex)
        {
            MessageBox.Show(ex.Message, Application.ResourceAssembly.GetName().Name,
                MessageBoxButton.OK, MessageBoxImage.Exclamation);
        }

        return result;
    }

    /// <summary>
    /// Throws with a looked-up message instead of returning an adapter.
    /// </summary>
    public DataAdapter GetDataAdapter()
    {
        throw new Exception(StringResolver.LookupString(778003612));
    }
}

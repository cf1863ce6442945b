/*
 * Turns the stored gazetteer definitions into rows for a list box. ConfigListGazetteers walks
 * GazDefs.Gazetteers, skips null entries, and copies each gazetteer's name and its Database owner,
 * table and type into a ConfigListGazetteerItem. Each item then works out its icon URI and its
 * shown table name when they are read, so changing Owner, TableName or DatabaseType later changes
 * what those two properties return.
 */
using System;
using System.Collections.ObjectModel;
using System.Xml.Serialization;
using System.Windows.Automation;
using System.Windows;

namespace Gazetteer
{
	/// <summary>
	/// ConfigListGazetteerItem
	/// used when listing Gazetteers in the ListBox
	/// </summary>
	public class ConfigListGazetteerItem
	{
		#region fields

		private string _Owner = null;
		private string _TableName = null;
		private string _DatabaseType = null;
		private string _GazetteerName = null;

		#endregion

		#region properties

		public ConfigListGazetteerItem()
		{

		}

		public string GazetteerName
		{
			get { return _GazetteerName; }
			set { _GazetteerName = value; }
		}

		public string TableName
		{
			get { return _TableName; }
			set { _TableName = value; }
		}

		public string Owner
		{
			get { return _Owner; }
			set { _Owner = value; }
		}

		public string DatabaseType
		{
			get { return _DatabaseType; }
			set { _DatabaseType = value; }
		}

		public string IconPath
		{
			get
			{
        // The type is upper-cased before matching, so "Postgres" and "POSTGRES" pick the same
        // icon. Any other value, for example "MS Access", falls to the Access image. ToUpper is
        // called on the field, so DatabaseType must be set before IconPath is read.
        switch (_DatabaseType.ToUpper())
        {
          case "SQL SERVER":
            return "pack://application:,,,/" + Loader.AppName + ";component/Resources/Images/SQLServer.png";
          case "POSTGRES":
            return "pack://application:,,,/" + Loader.AppName + ";component/Resources/Images/PostgreSQL.png";
          case "ORACLE":
            return "pack://application:,,,/" + Loader.AppName + ";component/Resources/Images/OracleDb.png";
          default:
            return "pack://application:,,,/" + Loader.AppName + ";component/Resources/Images/Access.png";
        }
      }
		}

		public string DisplayTableName
		{
			get
			{
				// A blank or whitespace owner gives the bare table, e.g. "Places". Owner "dbo"
				// gives "dbo.Places".
				if (string.IsNullOrWhiteSpace(_Owner))
				{
					return _TableName;
				}
				else
				{
					return string.Format("{0}.{1}", _Owner, _TableName);
				}
			}
		}


		#endregion
	}

	#region class: ConfigListGazetteers

  /// <summary>
  /// Observable collection of list bo objects
  /// </summary>
  public class ConfigListGazetteers : ObservableCollection<ConfigListGazetteerItem>
	{
		#region constructor
		/// <summary>
		/// constructor - create a list box item collection of database connection objects
		/// </summary>
		/// <param name="GazDefs">gazetteerdefinitions obj</param>
		public ConfigListGazetteers(GazetteerDefinitions GazDefs)
		{
			foreach (Gazetteer Gaz in GazDefs.Gazetteers)
			{
				// Null entries add no row, so the list can be shorter than GazDefs.Gazetteers.
				// Each non-null gazetteer's Database is read, so it must be set.
				if (Gaz != null)
				{
					this.Add(new ConfigListGazetteerItem()
					{
						GazetteerName = Gaz.Name,
						Owner = Gaz.Database.Owner,
						TableName = Gaz.Database.Table,
						DatabaseType = Gaz.Database.DatabaseType
					});
				}
			}
		}
		#endregion
	}
	#endregion

}

using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Resources;
using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.Data.TableCompatibilifier
{
	/// <summary>
	/// Builds the ordered list of SQL commands and their annotations needed to convert one table
	/// for a given database type.
	/// </summary>
	public class CompatibilifierCommands
	{
		private static readonly String m_AnnotationResourceBase = "Talbenor.GisLink.Common.Data.TableCompatibilifier.Resources.Annotations.{0}";
		/// <summary>
		/// SQL resources are keyed by namespace and database type, for example
		/// "...Resources.Sql.MapInfoTableCompat.Oracle". Annotations are shared by all database
		/// types.
		/// </summary>
		private static readonly String m_SqlResourceBase = "Talbenor.GisLink.Common.Data.TableCompatibilifier.Resources.Sql.{0}.{1}";
		private Database Db;
		private List<AnnotatedDbCommand> _commandsList;

		/// <summary>
		/// The list of commands to be executed for a given table conversion
		/// </summary>
		public List<AnnotatedDbCommand> Commands
		{
			get
			{
				// Commands are built lazily on first access and then cached; later changes to the
				// table info are not picked up unless Commands is reset.
				if (_commandsList == null)
				{
					_commandsList = GetCommands();
				}

				return _commandsList;
			}
			set
			{
				_commandsList = value;
			}
		}

		#region Local properties

		private TableInfo m_TableInfo;
		private List<String> m_OrderedStringIds;
		private String m_SqlResource;
		private String m_AnnotationResource;

		#endregion

		/// <summary>
		/// Construct a list of <see cref="AnnotatedDbCommand"/> instances that can then be executed
		/// </summary>
		/// <param name="tableInformation">Information about the table being converted.</param>
		/// <param name="db"><see cref="Database"/> against which the commands are created</param>
		/// <param name="resourceNameSpace">Resource from which to load the commands from</param>
		/// <param name="identifiers">List of ordered identifiers which correspond to the resource names in the given resource</param>
		public CompatibilifierCommands(TableInfo tableInformation, Database db, string resourceNameSpace, List<String> identifiers)
		{
			m_OrderedStringIds = identifiers;
			m_SqlResource = String.Format(m_SqlResourceBase, resourceNameSpace, db.DatabaseTypeDescription);
			m_AnnotationResource = String.Format(m_AnnotationResourceBase, resourceNameSpace);
			this.Db = db;
			this.m_TableInfo = tableInformation;
		}

		public List<AnnotatedDbCommand> GetCommands()
		{
			var list = new List<AnnotatedDbCommand>();
			AnnotatedDbCommand cmd;

			// The order of the identifiers is the order of execution, for example a sequence
			// before the trigger that uses it.
			foreach (String str in m_OrderedStringIds)
			{
				cmd = new AnnotatedDbCommand(GetCommandByName(str), GetAnnotationByName(str));
				list.Add(cmd);
			}

			return list;
		}

		private string GetAnnotationByName(string name)
		{
			ResourceManager manager = new ResourceManager(m_AnnotationResource, this.GetType().Assembly);
			// Returns null when the name has no annotation resource; that null is passed on into
			// the command unchecked.
			string value = manager.GetString(name);

			return value;
		}

		/// <summary>
		/// Get the correct <see cref="DbCommand"/> for the given resource name.
		/// </summary>
		/// <param name="name">Attribute corresponding to the SQL resource/command name that is required by the database.</param>
		/// <returns><see cref="DbCommand"/> that can be used to execute against the required database.</returns>
		private DbCommand GetCommandByName(string name)
		{
			ResourceManager manager = new ResourceManager(m_SqlResource, this.GetType().Assembly);
			string cmd_text = manager.GetString(name);

			// Table-specific values are spliced into the SQL text itself rather than bound as
			// parameters.
			cmd_text = m_TableInfo.ReplaceExposedProperties(cmd_text);

			return this.Db.GetCommand(cmd_text);
		}
	}
}

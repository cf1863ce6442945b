using System.Collections.Generic;

static partial class ModellerUtilities
{
	/// <summary>
	/// The named shift each appliance works to, for the shift bars of the utilisation report.
	/// </summary>
	public static readonly ApplianceShiftList ApplianceShifts = new ApplianceShiftList();

	public sealed class ApplianceShiftList
	{
		/// <summary>
		/// The id of the named shift, or -1 when the database holds no shift of that name.
		/// </summary>
		public int GetApplianceShiftId(string resourceId, string shiftPattern)
		{
			if (Database == null || string.IsNullOrEmpty(shiftPattern))
				return -1;
			return Database.GetShiftPk(shiftPattern);
		}
	}

	public sealed partial class CutCollection
	{
		public void Add(int id, string text)
		{
			items.Add(new CutItem(id, text));
		}

		/// <summary>
		/// The text held for an id, or an empty string when there is none.
		/// </summary>
		public string GetText(int id)
		{
			foreach (CutItem item in items)
			{
				if (item.Id == id)
					return item.Text;
			}
			return string.Empty;
		}

		public void Clear()
		{
			items.Clear();
		}

		internal sealed partial class CutItem
		{
			internal int Id { get { return id; } }

			internal string Text { get { return text; } }
		}
	}
}

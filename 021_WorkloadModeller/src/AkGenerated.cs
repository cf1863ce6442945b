using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;

internal static partial class AppUtilities
{
    public static void ShowAlert(string message, MessageBoxIcon icon)
    {
        if ((int)ModellerUtilities.ExportMode == 0)
        {
            ModellerUtilities.ShowMessage(message, MessageBoxButtons.OK, icon);
            return;
        }

        if (icon == MessageBoxIcon.Hand)
        {
            ModellerUtilities.WriteLogRaw(string.Format(EmbeddedStringLoader.GetString(942301717), message));
            return;
        }

        if (icon == MessageBoxIcon.Exclamation)
        {
            ModellerUtilities.WriteLogRaw(string.Format(EmbeddedStringLoader.GetString(942301737), message));
            return;
        }

        ModellerUtilities.WriteLogRaw(message);
    }

    private static void InitializeRandom(Desktop desktop)
    {
        if (CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942359278), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
        {
            int value = 0;
            if (int.TryParse(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942359201), string.Empty), out value))
            {
                random = new Random(value);
            }
            else
            {
                ShowAlert(string.Format(EmbeddedStringLoader.GetString(942301753), value), MessageBoxIcon.Exclamation);
                random = new Random();
            }
        }
        else
        {
            random = new Random();
        }
    }

    private static int NextRandomPercent()
    {
        if (random == null)
        {
            ModellerUtilities.WriteLogRaw(EmbeddedStringLoader.GetString(942302191));
            random = new Random();
        }

        return random.Next(0, 101);
    }

    private static long LookupRowId(string name, long id)
    {
        long rowId = -1L;
        DataTable table = ModellerUtilities.Database.GetData(Select.HighestRecordId, name, id.ToString());
        if (table.Rows.Count > 0)
        {
            rowId = Convert.ToInt32(table.Rows[0][EmbeddedStringLoader.GetString(942299716)]);
        }

        return rowId;
    }

    private static string CreateTempTable()
    {
        string tableName = string.Empty;
        if (ModellerUtilities.Database.CreateTable(14.ToString(), string.Empty))
        {
            tableName = ModellerUtilities.Database.CreatedTableOrView;
        }

        return tableName;
    }

    public static bool AnyItemActive(List<ModellerUtilities.ResponseRule> firstRules, List<ModellerUtilities.ResponseRule> secondRules)
    {
        if (firstRules != null)
        {
            foreach (ModellerUtilities.ResponseRule rule in firstRules)
            {
                if (rule.IsRelative)
                {
                    return true;
                }
            }
        }

        if (secondRules != null)
        {
            foreach (ModellerUtilities.ResponseRule rule in secondRules)
            {
                if (rule.IsRelative)
                {
                    return true;
                }
            }
        }

        return false;
    }

    private static bool ClearMatchingOverlay(int overlay, string value)
    {
        bool found;
        desktop.CreateClassTreeFilter(EmbeddedStringLoader.GetString(942302032), EmbeddedStringLoader.GetString(942302052));
        desktop.CreatePropertyFilter(EmbeddedStringLoader.GetString(942302073), string.Format(EmbeddedStringLoader.GetString(942301972), value));
        desktop.CombineFilter(EmbeddedStringLoader.GetString(942301984), EmbeddedStringLoader.GetString(942302032), EmbeddedStringLoader.GetString(942302073), 1);
        if (desktop.ScanOverlay(EmbeddedStringLoader.GetString(942302009), overlay, EmbeddedStringLoader.GetString(942301984), string.Empty) > 0)
        {
            desktop.EmptyList(EmbeddedStringLoader.GetString(942302009));
            found = true;
        }
        else
        {
            found = false;
        }

        return found;
    }

    private static bool OpenDatabases(Desktop desktop)
    {
        bool database;
        if (primaryDatabase != null)
        {
            primaryDatabase.CloseDatabase();
        }

        if (secondaryDatabase != null)
        {
            secondaryDatabase.CloseDatabase();
        }

        string oDBC = desktop.GetProfileStr(EmbeddedStringLoader.GetString(942362617), string.Empty);
        primaryDatabase = ConnectDatabase(oDBC);
        database = primaryDatabase != null;
        if (desktop.GetProfileStr(EmbeddedStringLoader.GetString(942362557), EmbeddedStringLoader.GetString(942362335)) == EmbeddedStringLoader.GetString(942377513))
        {
            oDBC = desktop.GetProfileStr(EmbeddedStringLoader.GetString(942362423), string.Empty);
            if (oDBC != string.Empty)
            {
                secondaryDatabase = ConnectDatabase(oDBC);
                database = database && secondaryDatabase != null;
            }
        }

        return database;
    }

    private static RcDb ConnectDatabase(string jsonString)
    {
        RcDb db = null;
        if (!(string.IsNullOrWhiteSpace(jsonString)))
        {
            try
            {
                DbGeneric.JsConnection connection = DbGeneric.JsConnection.Deserialize(jsonString);
                string databaseType = connection.DatabaseType;

                if (databaseType == EmbeddedStringLoader.GetString(942348109))
                {
                    var sqlServer = new DbSqlServer(connection.Server, connection.WindowsAuthentication, connection.User, connection.UnencryptedPassword(), connection.Database);
                    if (sqlServer.CanConnectToDatabase())
                    {
                        sqlServer.Schema = connection.Schema;
                        db = new RcDb(sqlServer);
                    }
                }
                else if (databaseType == EmbeddedStringLoader.GetString(942302126))
                {
                    var sqlLite = new DbSQLite();
                    if (sqlLite.CanConnectToDatabase(connection.Database))
                    {
                        db = new RcDb(sqlLite);
                    }
                }
                else
                {
                    ShowAlert(string.Format(EmbeddedStringLoader.GetString(942302131), connection.DatabaseType), MessageBoxIcon.Hand);
                }
            }
            catch (Exception e)
            {
                ShowAlert(e.Message, MessageBoxIcon.Hand);
            }

            db?.LoadTypeAndVersion();
        }

        return db;
    }

    private sealed class ActiveItem
    {
        private double firstValue;
        private double secondValue;
        private double thirdValue;
        private string firstText = string.Empty;
        private string secondText = string.Empty;

        public ActiveItem(string firstText, string secondText, double firstValue, double secondValue, double thirdValue)
        {
            this.firstText = firstText;
            this.secondText = secondText;
            this.firstValue = firstValue;
            this.secondValue = secondValue;
            this.thirdValue = thirdValue;
        }

        public string GetFirstText()
        {
            return firstText;
        }

        public void SetFirstText(string value)
        {
            firstText = value;
        }

        public string GetSecondText()
        {
            return secondText;
        }

        public void SetSecondText(string value)
        {
            secondText = value;
        }

        public double GetFirstValue()
        {
            return firstValue;
        }

        public void SetFirstValue(double value)
        {
            firstValue = value;
        }

        public double GetSecondValue()
        {
            return secondValue;
        }

        public void SetSecondValue(double value)
        {
            secondValue = value;
        }

        public double GetThirdValue()
        {
            return thirdValue;
        }
    }

    private sealed partial class EntryCollection
    {
        private List<EntryCollection.Entry> entries;

        public EntryCollection()
        {
            entries = new List<EntryCollection.Entry>();
        }

        public void AddEntry(string name, double length, double width, double height, int count)
        {
            EntryCollection.Entry entry = new EntryCollection.Entry(name, length, width, height, count);
            entries.Add(entry);
        }

        public void ClearEntries()
        {
            entries.Clear();
        }

        public void RemoveEntries(string name, double length)
        {
            foreach (EntryCollection.Entry entry in entries.ToArray())
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(entry.GetName() ?? string.Empty, name ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 & entry.GetLength() == length)
                {
                    entries.Remove(entry);
                }
            }
        }

        internal sealed partial class Entry
        {
            private double height;
            private int count;
            private string name;
            private double length;
            private double width;

            public Entry(string name, double length, double width, double height, int count)
            {
                this.height = height;
                this.count = count;
                this.name = name;
                this.length = length;
                this.width = width;
            }
        }
    }

    public sealed class Candidate
    {
        public double MinimumValue;
        public double MaximumValue;
        public double StepValue;
        public string TitleText = string.Empty;
        public string UnitText = string.Empty;
    }

    public struct Incident
    {
        public string Name;
        public int Id;
        public string Code;
        public string Description;
        public double Length;
        public double Width;
        public double Height;
        public double Depth;
        public DateTime StartDate;
        public DateTime EndDate;
        public double Rate;
        public bool IsEnabled;
        public double Cost;
        public bool IsLocked;
        public double Capacity;
        public long Size;
        public double Load;
        public bool IsDefault;
        public int Priority;
        public bool IsVisible;
        public List<int> Groups;
        public long Offset;
        public bool IsReadOnly;
        public string Notes;
        public double MinValue;
        public double MaxValue;
        public double Average;
        public bool IsSynced;
        public double Ratio;
        public long Total;
        public string Label;
    }

    public struct Allocation
    {
        public string Caption;
        public string Category;
        public double Amount;
        public double Weight;
        public int Count;
        public double Score;
        public int[] RowIndexes;
        public int[] ColumnIndexes;
        public int StartRow;
        public int EndRow;
        public int Level;
    }

    public struct BoundingBox
    {
        public double MinX;
        public double MinY;
        public double MaxX;
        public double MaxY;
    }
}

[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
[DebuggerNonUserCode]
internal sealed class ToolIconCatalog
{
    private static ResourceManager resourceManager;
    private static CultureInfo resourceCulture;

    internal ToolIconCatalog()
    {
    }

    internal static ResourceManager GetResourceManager()
    {
        if (resourceManager == null)
        {
            resourceManager = new ResourceManager(EmbeddedStringLoader.GetString(942354940), typeof(ToolIconCatalog).Assembly);
        }

        return resourceManager;
    }

    internal static CultureInfo GetResourceCulture()
    {
        return resourceCulture;
    }

    internal static void SetResourceCulture(CultureInfo value)
    {
        resourceCulture = value;
    }

    internal static Icon LoadToolIcon1()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357919), resourceCulture)));
    }

    internal static Icon LoadToolIcon2()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942366288), resourceCulture)));
    }

    internal static Icon LoadToolIcon3()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357928), resourceCulture)));
    }

    internal static Icon LoadToolIcon4()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357951), resourceCulture)));
    }

    internal static Icon LoadToolIcon5()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357845), resourceCulture)));
    }

    internal static Icon LoadToolIcon6()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357859), resourceCulture)));
    }

    internal static Icon LoadToolIcon7()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357886), resourceCulture)));
    }

    internal static Icon LoadToolIcon8()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942366272), resourceCulture)));
    }

    internal static Icon LoadToolIcon9()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942366323), resourceCulture)));
    }

    internal static Icon LoadToolIcon10()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357770), resourceCulture)));
    }

    internal static Icon LoadToolIcon11()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942366231), resourceCulture)));
    }

    internal static Icon LoadToolIcon12()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357787), resourceCulture)));
    }

    internal static Icon LoadToolIcon13()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942357809), resourceCulture)));
    }

    internal static Icon LoadToolIcon14()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942358220), resourceCulture)));
    }

    internal static Icon LoadToolIcon15()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942358234), resourceCulture)));
    }

    internal static Icon LoadToolIcon16()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942358262), resourceCulture)));
    }

    internal static Icon LoadToolIcon17()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942366209), resourceCulture)));
    }

    internal static Icon LoadToolIcon18()
    {
        return ((Icon)(GetResourceManager().GetObject(EmbeddedStringLoader.GetString(942366305), resourceCulture)));
    }

}

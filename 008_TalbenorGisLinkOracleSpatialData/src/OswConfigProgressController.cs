/*
 * Builds and runs the queue of SQL commands that adapt the selected Oracle table for ESRI or
 * MapInfo use, driving a generic progress page. The selected table and the requested command flags
 * reach the progress model through observer callbacks from the options page. SetInitialState then
 * reads the database from the shared container and builds the queue, and DoProgress runs that
 * queue on a background task. The runner's Init and Finish events switch the page status.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;
using Talbenor.GisLink.Common.UI.WizardPageControls.GenericProgress;
using Talbenor.GisLink.Common.UI.WizardPageControls.WarehouseConfig;
using Talbenor.GisLink.Common.Utility.Misc;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.TableCompatibilifier;

namespace Talbenor.GisLink.OracleSpatialDataWarehouse
{
  internal class OswConfigProgressController : GenericProgressController, IWarehouseConfigModelObserver, IDbSpatialTableModelObserver
  {
    protected SpatialDatabase Db;
    private ISpatialDbContainer DbContainer;
    private AnnotatedDbCommandRunner Runner;

    private string MasterMapXmlLocation;
    private string LandLineXmlLocation;

    /// <summary>
    /// Registers itself with both watched models so that later table and option changes are copied
    /// into the progress model.
    /// </summary>
    public OswConfigProgressController(IGenericProgressView view, IGenericProgressModel model,
      ISpatialDbContainer dbContainer, IWarehouseConfigModel watchedConfigModel, IDbSpatialTableModel watchedTableModel,
      string masterMapXmlLocation, string landLineXmlLocation)
      : base(view, model)
    {
      MasterMapXmlLocation = masterMapXmlLocation;
      LandLineXmlLocation = landLineXmlLocation;

      DbContainer = dbContainer;

      watchedConfigModel.AttachObserver(this);
      watchedTableModel.AttachObserver(this);
    }

    public void OnConfigCommandsChanged(object sender, WarehouseConfigModelChangeEventArgs e)
    {
      (Model as IWarehouseProgressConfig).ConfigCommands = e.ConfigCommands;
    }

    /// <summary>
    /// The database is read from the container here rather than in the constructor, because the
    /// container's Db is still unassigned when this controller is created alongside the other
    /// pages.
    /// </summary>
    public override void SetInitialState()
    {
      Db = DbContainer.Db;

      Queue<AnnotatedDbCommand> commands = GetConfigDbCommands();
      Runner = new OswAnnotatedDbCommandRunner(commands);
      Runner.Init += CommandRunner_Init;
      Runner.Finish += CommandRunner_Finish;

      // Steps is the length of the queue times 2 since we announce each command and then the result of the command.
      // This will be used when setting progress in our base class.
      Model.Steps = commands.Count * 2;
    }

    private void CommandRunner_Init(object sender, System.EventArgs e)
    {
      base.SetStatus(ProgressStatus.InProgress);
    }

    private void CommandRunner_Finish(object sender, System.EventArgs e)
    {
      // _progressFailure is inherited state; when it is set, the run ends with Failure status
      // instead of Finished.
      if (_progressFailure)
      {
        base.SetStatus(ProgressStatus.Failure);
      }
      else
      {
        base.SetStatus(ProgressStatus.Finished);
      }
    }

    /// <summary>
    /// Model must implement IWarehouseProgressConfig, with Table and ConfigCommands already set by
    /// the callbacks. ESRI commands are queued before MapInfo commands, and if neither flag is set
    /// the queue is empty and Steps becomes 0. For example, three ESRI commands and two MapInfo
    /// commands give a queue of five and ten progress steps.
    /// </summary>
    private Queue<AnnotatedDbCommand> GetConfigDbCommands()
    {
      WarehouseConfigTableCommands configCommands = (Model as IWarehouseProgressConfig).ConfigCommands;
      string tableName = (Model as IWarehouseProgressConfig).Table;

      var commands = new List<AnnotatedDbCommand>();

      if (configCommands.HasFlag(WarehouseConfigTableCommands.IsCompatible))
      {
        // Chech if the compat check should return in file style.
        bool esriFileStyle = configCommands.HasFlag(WarehouseConfigTableCommands.EsriFileStyle);

        var esriCompat = new EsriTableCompatibilifier(tableName, Db, esriFileStyle);
        commands.AddRange(esriCompat.GetCommands());
      }

      if (configCommands.HasFlag(WarehouseConfigTableCommands.IsMapinfoStyled))
      {
        TableCompatibilifer mapCompat;
        bool lookupXmlForWeight = configCommands.HasFlag(WarehouseConfigTableCommands.UseStyleSheet);

        // With UseStyleSheet set, the compatibilifier gets dictionaries built from the two style
        // XML files whose paths were given to the constructor; otherwise it is built without them.
        if(lookupXmlForWeight)
        {
          // Create a dictionary from the xml
          Dictionary<string, List<string>> masterDict = MapInfoStyleBuilder.BuildStyleDict(MasterMapXmlLocation);
          Dictionary<string, List<string>> landDict = MapInfoStyleBuilder.BuildStyleDict(LandLineXmlLocation);

          mapCompat = new MapInfoTableCompatibilifier(tableName, Db, masterDict, landDict);
        } 
        else 
        {
          // The table complaitibilfier will sort this one out
          mapCompat = new MapInfoTableCompatibilifier(tableName, Db);
        }

        commands.AddRange(mapCompat.GetCommands());
      }

      return new Queue<AnnotatedDbCommand>(commands);
    }

    protected override void DoProgress()
    {
      // The runner executes the whole queue on a started task, so DoProgress returns before any
      // command runs; results arrive through the inherited _progress.
      var task = new Task(() =>
      {
        Runner.Run(_progress);
      });
      task.Start();
    }

    public void OnTableListChanged(object sender, SpatialTableModelChangeEventArgs e)
    {
    }

    public void OnSelectedTableChanged(object sender, SpatialTableModelChangeEventArgs e)
    {
      (Model as IWarehouseProgressConfig).Table = e.SelectedTable.TableName;
    }
  }
}

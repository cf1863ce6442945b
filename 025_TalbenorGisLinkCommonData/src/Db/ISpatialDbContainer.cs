using System.Data.Common;
#if MONO
#endif


namespace Talbenor.GisLink.Common.Data.Db
{
	#region ISpatialDbContainer
	public interface ISpatialDbContainer
	{
		SpatialDatabase Db { get; set; }
	}
	#endregion
}

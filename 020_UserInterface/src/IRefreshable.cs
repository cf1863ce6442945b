/// <summary>
/// Implementers reload their displayed data on demand.
/// </summary>
internal interface IRefreshable
{
	void Refresh();
}

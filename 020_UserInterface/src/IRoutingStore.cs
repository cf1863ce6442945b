/// <summary>
/// A routing store reports readiness, exposes its state and can be reset.
/// </summary>
internal interface IRoutingStore
{
	bool IsReady();
	object GetState();
	void Reset();
}

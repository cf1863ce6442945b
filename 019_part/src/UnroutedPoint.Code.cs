/*
 * Holds one unrouted result: the start reference, the end reference that could not be routed, and
 * an integer reason. Values are set through the constructor or setter methods. The calculator
 * passes either 1 or an expression id as the reason.
 */
using System.Windows.Forms;

public sealed class UnroutedPoint
{
	private string originReference;

	private string pointReference;

	private int reason;

	public UnroutedPoint()
	{
	}

	public UnroutedPoint(string originReference, string pointReference, int reason)
	{
		this.SetOriginReference(originReference);
		this.SetPointReference(pointReference);
		this.SetReason(reason);
	}

	public string OriginReference()
	{
		return this.originReference;
	}

	public void SetOriginReference(string value)
	{
		this.originReference = value;
	}

	public string PointReference()
	{
		return this.pointReference;
	}

	public void SetPointReference(string value)
	{
		this.pointReference = value;
	}

	public int Reason()
	{
		return this.reason;
	}

	public void SetReason(int value)
	{
		this.reason = value;
	}
}

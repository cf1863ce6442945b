using System.Collections.Generic;
using System.Globalization;

/// <summary>
/// One route measured from a start to a location: the references of both ends, the expression,
/// the cost as text and the distance, as the worker saves them.
/// </summary>
public sealed class RouteCost
{
	private readonly string startReference;

	private readonly string endReference;

	private readonly string expression;

	private readonly string cost;

	private readonly string distance;

	public RouteCost(string startReference, string endReference, string expression, string cost, string distance)
	{
		this.startReference = startReference;
		this.endReference = endReference;
		this.expression = expression;
		this.cost = cost;
		this.distance = distance;
	}

	public string StartReference()
	{
		return this.startReference;
	}

	public string EndReference()
	{
		return this.endReference;
	}

	public string Expression()
	{
		return this.expression;
	}

	public string Cost()
	{
		return this.cost;
	}

	public double Distance()
	{
		return double.Parse(this.distance, CultureInfo.CurrentCulture);
	}
}

/// <summary>The engine's RouteMatrix answer: the routes it found.</summary>
public sealed class RouteResponse
{
	public List<RouteEntry> Routes { get; set; }
}

/// <summary>One route of a RouteMatrix answer.</summary>
public sealed class RouteEntry
{
	public string StartReference { get; set; }

	public string EndReference { get; set; }

	public string Cost { get; set; }

	public double Distance { get; set; }
}

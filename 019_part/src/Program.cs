/*
 * Runs a form built from the command-line arguments until it closes.
 */
using System;
using System.Windows.Forms;

internal static class Program
{
	[STAThread]
	private static void Main(string[] args)
	{
		Application.Run(new RouteCostCalculatorForm(args));
	}
}

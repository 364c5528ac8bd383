using System.Windows.Automation;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using Xceed.Wpf.Toolkit;

/*
 * Erweiterung des Standard Xceed DoubleUpDowns um Zugriff
 * auf die Textauswahl und die Cursorposition.
 */

namespace WPFGlobalResources
{
	public class BetterDoubleUpDown : DoubleUpDown
	{
		public string SelectedText
		{
			get { return TextBox.SelectedText; }
			set { TextBox.SelectedText = value; }
		}

		public int CaretIndex
		{
			get { return TextBox.CaretIndex; }
			set { TextBox.CaretIndex = value; }
		}
	}
}

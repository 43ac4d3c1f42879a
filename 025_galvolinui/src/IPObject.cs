/*
 * Defines the contract for a printable object: it attaches to a PrintDocument, handles BeginPrint
 * and PrintPage, and renders to printer, clipboard, text, HTML or RTF, with overloads limiting
 * output to the selection.
 */
using System.Drawing.Printing;
using System.Drawing;

namespace galvolin.ui
{
	public interface IPObject
	{
		void SetPrintDoc( PrintDocument printDocument );
		void BeginPrint( object sender, PrintEventArgs e );
		void PrintPage( object sender, PrintPageEventArgs e );
		int GetBottom();
		SubArea GetSubArea();
		void SetDefaultFont( Font font );
		void SetSelectionOnly( bool bSelectionOnly );

		void Print();
		void Print( bool bSelectionOnly );

		void ToClipboard();
		void ToClipboard( bool bSelectionOnly );

		string ToText();
		string ToText( bool bSelectionOnly );

		string ToHTML();
		string ToHTML( bool bSelectionOnly );

		string ToRtf();
		string ToRtf( bool bSelectionOnly );
	}
}

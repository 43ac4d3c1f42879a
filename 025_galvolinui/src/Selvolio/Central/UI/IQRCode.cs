/*
 * Declares a dispatch-only COM interface whose single method sits at DispId 1; ComVisible(false)
 * hides it from COM.
 */
using System;
using System.Runtime.InteropServices;

namespace Selvolio.Central.UI
{
	[Guid( "55575D40-CA3C-4FDC-A673-8D39314F6807" )]
	[InterfaceType( ComInterfaceType.InterfaceIsIDispatch )]
	[ComVisible( false )]
	public interface IQRCode
	{
		[DispId( 1 )]
		void CreateQRCode( string[] args );
	}
}

/*
 * COM callback reporting a view's list changes as an integer change kind plus old and new indexes.
 */
using System;
using System.Runtime.InteropServices;
using System.Data.Common;

namespace IxneTro.Data
{
	[Guid("CE1BB6C3-C840-4F23-B646-37F9345A8A3D")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDataViewEvents
	{
		void ListChanged (int ListChangedType, int OldIndex, int NewIndex);
	}
}

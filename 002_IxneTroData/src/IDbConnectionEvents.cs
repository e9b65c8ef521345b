/*
 * COM callback interface for connection events: state changes arrive as integer states, and info
 * messages carry a source, code, text and an error collection.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Data.Common;

namespace IxneTro.Data
{
	[Guid("515EA3EC-9669-4FEB-BCF2-6BB35FC113E9")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDbConnectionEvents
	{
		void StateChange(int OriginalState, int CurrentState);

		void InfoMessage(string Source, int Code, String Message, ICollection Errors);
	}
}

/*
 * Runs Firebird backup and restore through FbService subclasses. FirebirdService keeps the
 * settings in one FbConnectionStringBuilder, copies them into the service's connection string on
 * every access, and queues each line of service output for GetNextLine. FirebirdBackup and
 * FirebirdRestore create their service in the constructor, then take backup files, flags and
 * sizes, and run with Start. Afterwards the caller reads output by calling GetNextLine until it
 * returns false, and Close discards any lines not read.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using FirebirdSql.Data.FirebirdClient;
using FirebirdSql.Data.Services;

namespace IxneTro.Data.Firebird
{
	[
	Guid("11194D4B-C0F9-43AF-A63B-B1E84CBBA9AB"),
	]
	public class FirebirdService : MarshalByRefObject, IFirebirdService
	{
		private FbService m_FbService = null;
		private FbConnectionStringBuilder m_Parameters = new FbConnectionStringBuilder();
		private Queue<String> m_Lines = new Queue<String>();

		/// <summary>
		/// The provider takes its parameters as a connection string, so each use hands it the
		/// current ones; the lines it outputs wait for GetNextLine.
		/// </summary>
		protected FbService m_Service
		{
			get
			{
				// Copying on each access means changes made through Parameters reach the service
				// with no separate apply step.
				if (m_FbService != null)
					m_FbService.ConnectionString = m_Parameters.ToString();
				return m_FbService;
			}
			set
			{
				m_FbService = value;
				// The subscription is added each time a service is assigned; the subclasses assign
				// once, in their constructors.
				m_FbService.ServiceOutput += (sender, e) => m_Lines.Enqueue(e.Message);
			}
		}
		public FirebirdService()
		{
		}

		public IFirebirdServiceParameters Parameters
		{
			get 
			{
				// The returned wrapper shares this builder, so setting a property on it edits
				// these parameters directly.
				return new FirebirdServiceParameters(m_Parameters);
			}
			set 
			{
				// The value's Parameters object must be an FbConnectionStringBuilder; it replaces
				// the current builder rather than being copied into it.
				m_Parameters = (FbConnectionStringBuilder)value.Parameters;
			}
		}
		
		public int QueryBufferSize
		{
			get 
			{
				return m_Service.QueryBufferSize;
			}
			set 
			{
				m_Service.QueryBufferSize = value;
			}
		}

		public int State
		{
			get
			{
				return (int)m_Service.State;
			}
		}

		public bool GetNextLine(out String line)
		{
			// An empty queue gives false with an empty string; a queued null line reads the same
			// way.
			line = m_Lines.Count > 0 ? m_Lines.Dequeue() : null;
			if (line == null)
			{
				line = "";
				return false;
			}
			return true;
		}

		public void Close()
		{
			// Only the output queue is emptied; the service and its parameters stay as they are.
			m_Lines.Clear();
		}
	}

	[
	Guid("71845D3A-71F3-4A0D-8DA6-49893032ED51"),
	]
	public class FirebirdBackup : FirebirdService, IFirebirdBackup
	{
		public FirebirdBackup() : base()
		{
			// Created with a null connection string; the m_Service getter fills it in from the
			// parameters before each use.
			m_Service = new FirebirdSql.Data.Services.FbBackup(null);
		}

		public int GetBackupFileCount()
		{
			return ((FbBackup)m_Service).BackupFiles.Count;
		}

		public String GetBackupFileName(int index)
		{
			return ((FbBackupFile)((FbBackup)m_Service).BackupFiles[index]).BackupFile;
		}

		public int GetBackupFileLength(int index)
		{
			// A file added with length 0 is stored with a null length, and this reports it as 0
			// again, which matches the mapping in AddBackupFile.
			return ((FbBackupFile)((FbBackup)m_Service).BackupFiles[index]).BackupLength ?? 0;
		}

		public void AddBackupFile(String Name, int Length)
		{
			FbBackupFile fbf;
			// The server refuses a length of 0: no length goes as null.
			fbf = new FbBackupFile(Name, Length != 0 ? Length : (int?)null);
			((FbBackup)m_Service).BackupFiles.Add(fbf);
		}

		public void RemoveBackupFile(String Name, bool CaseSensitive)
		{
			FbBackupFile fbf;
			int i;
			for (i = 0; i < ((FbBackup)m_Service).BackupFiles.Count; i++)
			{
				fbf = (FbBackupFile)((FbBackup)m_Service).BackupFiles[i];
				// Case is ignored when CaseSensitive is false, so "A.FBK" matches "a.fbk". Only
				// the first match is removed, and no match leaves the list unchanged.
				if (String.Compare(fbf.BackupFile, Name, !CaseSensitive) == 0)
				{
					((FbBackup)m_Service).BackupFiles.Remove(fbf);
					break;
				}
			}
		}

		public void ClearBackupFiles()
		{
			((FbBackup)m_Service).BackupFiles.Clear();
		}

		public int Factor
		{
			get {
				return ((FbBackup)m_Service).Factor;
			}
			set {
				((FbBackup)m_Service).Factor = value;
			}
		}

		public int Options
		{
			get {
				return (int)((FbBackup)m_Service).Options;
			}
			set {
				((FbBackup)m_Service).Options = (FbBackupFlags)value;
			}
		}

		public bool Verbose
		{
			get {
				return ((FbBackup)m_Service).Verbose;
			}
			set {
				((FbBackup)m_Service).Verbose = value;
			}
		}

		public void Start()
		{
			// The provider waits for the server to finish only with verbose output: without Verbose,
			// an interval output asks for as few lines as it can.
			((FbBackup)m_Service).VerboseInterval = Verbose ? (int?)null : int.MaxValue;
			((FbBackup)m_Service).Execute();
		}
	}

	[
	Guid("AC184FA4-5A91-4483-BDDB-384CB1371786"),
	]
	public class FirebirdRestore : FirebirdService, IFirebirdRestore
	{
		public FirebirdRestore() : base()
		{
			m_Service = new FirebirdSql.Data.Services.FbRestore(null);
		}

		public int GetBackupFileCount()
		{
			return ((FbRestore)m_Service).BackupFiles.Count;
		}

		public String GetBackupFileName(int index)
		{
			return ((FbBackupFile)((FbRestore)m_Service).BackupFiles[index]).BackupFile;
		}

		public int GetBackupFileLength(int index)
		{
			return ((FbBackupFile)((FbRestore)m_Service).BackupFiles[index]).BackupLength ?? 0;
		}

		public void AddBackupFile(String Name, int Length)
		{
			FbBackupFile fbf;
			// The server refuses a length of 0: no length goes as null.
			fbf = new FbBackupFile(Name, Length != 0 ? Length : (int?)null);
			((FbRestore)m_Service).BackupFiles.Add(fbf);
		}

		public void RemoveBackupFile(String Name, bool CaseSensitive)
		{
			FbBackupFile fbf;
			int i;
			for (i = 0; i < ((FbRestore)m_Service).BackupFiles.Count; i++)
			{
				fbf = (FbBackupFile)((FbRestore)m_Service).BackupFiles[i];
				// Same first-match rule as in FirebirdBackup.
				if (String.Compare(fbf.BackupFile, Name, !CaseSensitive) == 0)
				{
					((FbRestore)m_Service).BackupFiles.Remove(fbf);
					break;
				}
			}
		}

		public void ClearBackupFiles()
		{
			((FbRestore)m_Service).BackupFiles.Clear();
		}

		public int Options
		{
			get {
				return (int)((FbRestore)m_Service).Options;
			}
			set {
				((FbRestore)m_Service).Options = (FbRestoreFlags)value;
			}
		}

		public int PageBuffers
		{
			get {
				// A page buffer count or page size that was never set reads as 0.
				return ((FbRestore)m_Service).PageBuffers ?? 0;
			}
			set {
				((FbRestore)m_Service).PageBuffers = value;
			}
		}
		
		public int PageSize
		{
			get {
				return ((FbRestore)m_Service).PageSize ?? 0;
			}
			set {
				((FbRestore)m_Service).PageSize = value;
			}
		}

		public bool Verbose
		{
			get {
				return ((FbRestore)m_Service).Verbose;
			}
			set {
				((FbRestore)m_Service).Verbose = value;
			}
		}

		public void Start()
		{
			// The provider waits for the server to finish only with verbose output: without Verbose,
			// an interval output asks for as few lines as it can.
			((FbRestore)m_Service).VerboseInterval = Verbose ? (int?)null : int.MaxValue;
			((FbRestore)m_Service).Execute();
		}
	}
}

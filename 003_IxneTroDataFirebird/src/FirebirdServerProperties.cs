/*
 * Reads server-wide information for COM callers through an FbServerProperties held in m_Service.
 * Each property get calls the matching provider method again, and nothing is cached. ServerConfig
 * wraps the fetched FbServerConfig in a new FirebirdServerConfig, whose setters throw.
 */
using System;
using System.Collections.Generic;
using FirebirdSql.Data.Services;

namespace IxneTro.Data.Firebird
{
    // Class FirebirdServerProperties
    [System.Runtime.InteropServices.GuidAttribute("642C8AAE-ADD5-45F5-8ED5-F25B87644F06")]
    public class FirebirdServerProperties: FirebirdService, IFirebirdServerProperties
    {
        // Constructor
        public FirebirdServerProperties()
        {
            m_Service = new FbServerProperties(null);
        }

        // Properties
        public int ConnectionCount
        {
            get
            {
                // ConnectionCount and Databases each call GetDatabasesInfo on their own. Reading
                // both makes two provider calls, not one shared result.
                return ((FbServerProperties)this.m_Service).GetDatabasesInfo().ConnectionCount;
            }
        }

        // Properties
        public string[] Databases
        {
            get
            {
                // The provider's databases are copied into a List and then into a string array to
                // match the string[] that IFirebirdServerProperties declares. For example, two
                // databases yield a new two-element array, built again on each read.
                List<string> _collection = new List<string>(((FbServerProperties)this.m_Service).GetDatabasesInfo().Databases);
                string[] _obj = new string[_collection.Count];
                _collection.CopyTo(_obj, 0);
                return _obj;
            }
        }

        // Properties
        public string Implementation
        {
            get
            {
                return ((FbServerProperties)this.m_Service).GetImplementation();
            }
        }

        // Properties
        public string LockManager
        {
            get
            {
                return ((FbServerProperties)this.m_Service).GetLockManager();
            }
        }

        // Properties
        public string MessageFile
        {
            get
            {
                return ((FbServerProperties)this.m_Service).GetMessageFile();
            }
        }

        // Properties
        public string RootDirectory
        {
            get
            {
                return ((FbServerProperties)this.m_Service).GetRootDirectory();
            }
        }

        // Properties
        public IFirebirdServerConfig ServerConfig
        {
            get
            {
                // A new wrapper is returned on every read, so two reads give two distinct objects;
                // callers should not compare them by reference.
                return new FirebirdServerConfig(((FbServerProperties)this.m_Service).GetServerConfig());
            }
        }

        // Properties
        public string ServerVersion
        {
            get
            {
                return ((FbServerProperties)this.m_Service).GetServerVersion();
            }
        }

    }
}

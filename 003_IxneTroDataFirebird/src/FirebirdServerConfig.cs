using FirebirdSql.Data.Firebird.Services;

namespace IxneTro.Data.Firebird
{
    // Class FirebirdServerConfig
    [System.Runtime.InteropServices.GuidAttribute("4D40E865-AC61-46A4-A1D7-4E23578DB533")]
    public class FirebirdServerConfig: FirebirdService, IFirebirdServerConfig
    {
        // Fields
        private FbServerConfig m_Config;

        // Constructor
        public FirebirdServerConfig(FbServerConfig config)
        {
            // No FbService is created for this wrapper, so m_Service stays whatever the base class
            // leaves it. Every property reads and writes the given FbServerConfig instead.
            m_Config = config;
        }

        // Properties
        public int LockMemSize
        {
            get
            {
                // Each getter reads the wrapped FbServerConfig directly, so changes made elsewhere
                // to that same object show up here.
                return m_Config.LockMemSize;
            }
            set
            {
                // Setters change only the wrapped FbServerConfig object. Nothing in this class
                // sends the value to the server.
                m_Config.LockMemSize = value;
            }
        }

        // Properties
        public int LockSemCount
        {
            get
            {
                return m_Config.LockSemCount;
            }
            set
            {
                // The value is stored as given, and no range check is made here.
                m_Config.LockSemCount = value;
            }
        }

        // Properties
        public int LockSignal
        {
            get
            {
                return m_Config.LockSignal;
            }
            set
            {
                m_Config.LockSignal = value;
            }
        }

        // Properties
        public int EventMemorySize
        {
            get
            {
                return m_Config.EventMemorySize;
            }
            set
            {
                // Values pass through unchanged in both directions.
                m_Config.EventMemorySize = value;
            }
        }

        // Properties
        public int PrioritySwitchDelay
        {
            get
            {
                return m_Config.PrioritySwitchDelay;
            }
            set
            {
                m_Config.PrioritySwitchDelay = value;
            }
        }

        // Properties
        public int MinMemory
        {
            get
            {
                return m_Config.MinMemory;
            }
            set
            {
                // MinMemory and MaxMemory are set independently, and nothing here checks their
                // order against each other.
                m_Config.MinMemory = value;
            }
        }

        // Properties
        public int MaxMemory
        {
            get
            {
                return m_Config.MaxMemory;
            }
            set
            {
                // No check is made against MinMemory.
                m_Config.MaxMemory = value;
            }
        }

        // Properties
        public int LockGrantOrder
        {
            get
            {
                return m_Config.LockGrantOrder;
            }
            set
            {
                m_Config.LockGrantOrder = value;
            }
        }

        // Properties
        public int AnyLockMemory
        {
            get
            {
                return m_Config.AnyLockMemory;
            }
            set
            {
                // The Any* properties are stored separately from their matching Lock* and Event*
                // values.
                m_Config.AnyLockMemory = value;
            }
        }

        // Properties
        public int AnyLockSemaphore
        {
            get
            {
                return m_Config.AnyLockSemaphore;
            }
            set
            {
                m_Config.AnyLockSemaphore = value;
            }
        }

        // Properties
        public int AnyLockSignal
        {
            get
            {
                return m_Config.AnyLockSignal;
            }
            set
            {
                m_Config.AnyLockSignal = value;
            }
        }

        // Properties
        public int AnyEventMemory
        {
            get
            {
                return m_Config.AnyEventMemory;
            }
            set
            {
                m_Config.AnyEventMemory = value;
            }
        }

        // Properties
        public int LockHashSlots
        {
            get
            {
                return m_Config.LockHashSlots;
            }
            set
            {
                m_Config.LockHashSlots = value;
            }
        }

        // Properties
        public int DeadlockTimeout
        {
            get
            {
                return m_Config.DeadlockTimeout;
            }
            set
            {
                // The timeout is stored as a plain int, with no unit conversion here.
                m_Config.DeadlockTimeout = value;
            }
        }

        // Properties
        public int LockRequireSpins
        {
            get
            {
                return m_Config.LockRequireSpins;
            }
            set
            {
                m_Config.LockRequireSpins = value;
            }
        }

        // Properties
        public int ConnectionTimeout
        {
            get
            {
                return m_Config.ConnectionTimeout;
            }
            set
            {
                // The value passes through with no conversion.
                m_Config.ConnectionTimeout = value;
            }
        }

        // Properties
        public int DummyPacketInterval
        {
            get
            {
                return m_Config.DummyPacketInterval;
            }
            set
            {
                m_Config.DummyPacketInterval = value;
            }
        }

        // Properties
        public int IpcMapSize
        {
            get
            {
                return m_Config.IpcMapSize;
            }
            set
            {
                m_Config.IpcMapSize = value;
            }
        }

        // Properties
        public int DefaultDbCachePages
        {
            get
            {
                return m_Config.DefaultDbCachePages;
            }
            set
            {
                // This is the last of the pass-through setters.
                m_Config.DefaultDbCachePages = value;
            }
        }
    }
}

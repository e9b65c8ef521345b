/*
 * Presents a provider server configuration record to COM callers as IFirebirdServerConfig.
 * FirebirdServerProperties.ServerConfig creates one of these around the FbServerConfig it has just
 * fetched, and the constructor only keeps that object in m_Config. Each of the nineteen getters
 * returns the same-named int from m_Config, and each setter throws NotSupportedException. A client
 * can therefore read every value, but any write fails. This class makes no service call of its
 * own, so the values are whatever the FbServerConfig passed in holds.
 */
using FirebirdSql.Data.Services;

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
            // leaves it. Every property reads the given FbServerConfig instead.
            m_Config = config;
        }

        // Properties
        public int LockMemSize
        {
            // Every getter reads straight from m_Config on each access, and nothing is cached
            // here. The constructor does not check its argument, so a null config makes each
            // getter throw NullReferenceException.
            get
            {
                return m_Config.LockMemSize;
            }
            // The setter exists only because IFirebirdServerConfig declares both get and set for
            // each property. Removing it would stop the class from implementing that interface.
            set
            {
                // The provider's FbServerConfig is read-only, so every setter throws.
                throw new System.NotSupportedException();
            }
        }

        // Properties
        public int LockSemCount
        {
            get
            {
                return m_Config.LockSemCount;
            }
            // As with LockMemSize, any assignment throws, even one that repeats the current value.
            set
            {
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
            }
        }

        // Properties
        public int MaxMemory
        {
            get
            {
                // MinMemory and MaxMemory are two independent reads of m_Config. Nothing here
                // checks how the two values relate to each other.
                return m_Config.MaxMemory;
            }
            set
            {
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
            }
        }

        // Properties
        public int ConnectionTimeout
        {
            get
            {
                // ConnectionTimeout is passed through as the raw int from m_Config, with no unit
                // conversion or range check.
                return m_Config.ConnectionTimeout;
            }
            set
            {
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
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
                throw new System.NotSupportedException();
            }
        }

        // Properties
        public int DefaultDbCachePages
        {
            get
            {
                return m_Config.DefaultDbCachePages;
            }
            // Like every setter above, this one throws before touching m_Config, so the wrapped
            // object is never changed through this class.
            set
            {
                throw new System.NotSupportedException();
            }
        }
    }
}

/*
 * Wraps an IObjectFactoryV1 and forwards each CreateObject overload to it with the same type
 * arguments and parameters. Every overload returns the wrapped factory's result unchanged, without
 * putting an adapter around it. The constructor unwraps any adapter of this class it receives
 * through ConvertAdapterViewToSourceView. A factory adapter built from another factory adapter
 * therefore calls the underlying factory directly instead of going through a chain.
 */
using System;

using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters
{
    [Serializable]
    [Adapter()]
    public class CAdapterObjectFactoryInterfaceV1InterfaceToV1Interface :
        IObjectFactoryV1
    {
        /// <summary>
        /// Holds the underlying factory, never an adapter of this class. It is null if the
        /// constructor got null, and every CreateObject call then throws NullReferenceException.
        /// </summary>
        private IObjectFactoryV1 m_Factory;

        public CAdapterObjectFactoryInterfaceV1InterfaceToV1Interface(IObjectFactoryV1 Factory)
        {
            m_Factory = ConvertAdapterViewToSourceView(Factory);
        }

        /// <summary>
        /// Passes the requested type straight through. Any exception the wrapped factory throws for
        /// an unsupported type reaches the caller unchanged.
        /// </summary>
        public Obj CreateObject<Obj>()
        {
            return m_Factory.CreateObject<Obj>();
        }

        /// <summary>
        /// This overload and the ones after it differ only in the count of constructor-style
        /// parameters, from one up to ten. Each passes its arguments in the same order and with the
        /// same type arguments.
        /// </summary>
        public Obj CreateObject<Obj, P1>(P1 Param1)
        {
            return m_Factory.CreateObject<Obj, P1>(Param1);
        }

        public Obj CreateObject<Obj, P1, P2>(P1 Param1, P2 Param2)
        {
            return m_Factory.CreateObject<Obj, P1, P2>(Param1, Param2);
        }

        public Obj CreateObject<Obj, P1, P2, P3>(P1 Param1, P2 Param2, P3 Param3)
        {
            return m_Factory.CreateObject<Obj, P1, P2, P3>(Param1, Param2, Param3);
        }

        public Obj CreateObject<Obj, P1, P2, P3, P4>(P1 Param1, P2 Param2, P3 Param3, P4 Param4)
        {
            return m_Factory.CreateObject<Obj, P1, P2, P3, P4>(Param1, Param2, Param3, Param4);
        }

        public Obj CreateObject<Obj, P1, P2, P3, P4, P5>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5)
        {
            return m_Factory.CreateObject<Obj, P1, P2, P3, P4, P5>(Param1, Param2, Param3, Param4, Param5);
        }

        public Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6)
        {
            return m_Factory.CreateObject<Obj, P1, P2, P3, P4, P5, P6>(Param1, Param2, Param3, Param4, Param5, Param6);
        }

        public Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6, P7 Param7)
        {
            return m_Factory.CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7>(Param1, Param2, Param3, Param4, Param5, Param6, Param7);
        }

        public Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7, P8>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6, P7 Param7, P8 Param8)
        {
            return m_Factory.CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7, P8>(Param1, Param2, Param3, Param4, Param5, Param6, Param7, Param8);
        }

        public Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7, P8, P9>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6, P7 Param7, P8 Param8, P9 Param9)
        {
            return m_Factory.CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7, P8, P9>(Param1, Param2, Param3, Param4, Param5, Param6, Param7, Param8, Param9);
        }

        public Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7, P8, P9, P10>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6, P7 Param7, P8 Param8, P9 Param9, P10 Param10)
        {
            return m_Factory.CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7, P8, P9, P10>(Param1, Param2, Param3, Param4, Param5, Param6, Param7, Param8, Param9, Param10);
        }

        /// <summary>
        /// Returns the inner factory of an adapter of this class, or the argument itself; null
        /// stays null. One step is enough because the inner factory was already unwrapped when that
        /// adapter was built.
        /// </summary>
        internal static IObjectFactoryV1 ConvertAdapterViewToSourceView(IObjectFactoryV1 Factory)
        {
            CAdapterObjectFactoryInterfaceV1InterfaceToV1Interface AdapterFactory = Factory as CAdapterObjectFactoryInterfaceV1InterfaceToV1Interface;
            IObjectFactoryV1 SourceFactory = Factory;
            if (AdapterFactory != null)
            {
                SourceFactory = AdapterFactory.m_Factory;
            }
            return SourceFactory;
        }
    }
}

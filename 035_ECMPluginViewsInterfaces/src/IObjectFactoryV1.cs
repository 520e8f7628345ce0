/*
 * Generic factory through which a plug-in asks the host to build an object of type Obj, passing
 * zero to ten arguments typed by the extra type parameters. The host hands it out through
 * GetObjectFactory, and the host's own comment says objects made this way are owned by the host
 * session.
 */
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Views.Interfaces
{
  public interface IObjectFactoryV1
  {
    Obj CreateObject<Obj>( );
    /// <summary>
    /// Obj does not appear among the parameters, so C# cannot infer it and every type argument must
    /// be written, as in CreateObject&lt;T, int&gt;(5).
    /// </summary>
    Obj CreateObject<Obj, P1>( P1 Param1 );
    Obj CreateObject<Obj, P1, P2>( P1 Param1, P2 Param2 );
    Obj CreateObject<Obj, P1, P2, P3>( P1 Param1, P2 Param2, P3 Param3 );
    Obj CreateObject<Obj, P1, P2, P3, P4>( P1 Param1, P2 Param2, P3 Param3, P4 Param4 );
    Obj CreateObject<Obj, P1, P2, P3, P4, P5>( P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5 );
    Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6>( P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6 );
    Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7>( P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6, P7 Param7 );
    Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7, P8>( P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6, P7 Param7, P8 Param8 );
    Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7, P8, P9>( P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6, P7 Param7, P8 Param8, P9 Param9 );
    Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7, P8, P9, P10>( P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6, P7 Param7, P8 Param8, P9 Param9, P10 Param10 );
  }//End Interface

}//End NameSpace

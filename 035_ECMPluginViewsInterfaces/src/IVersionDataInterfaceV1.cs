/*
 * Copy contracts inherited by the versioned data interfaces; the class constraint limits every
 * type parameter to reference types.
 */
namespace ECMPlugin.Views.Interfaces
{
  public interface VersionedDataInterfaceV1<V1T> where V1T : class
  {
    void Copy( out V1T V1Obj );
    void Copy( V1T V1Obj );
  }//End Interface

  public interface VersionedDataInterfaceV2<V1T, V2T> where V1T : class where V2T : class
  {
    void Copy( out V1T V1Obj );
    void Copy( V1T V1Obj );
    void Copy( out V2T V2Obj );
    void Copy( V2T V2Obj );
  }//End Interface

}//End NameSpace

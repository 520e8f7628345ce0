/*
 * Row contract pairing an integer MID with its text description.
 */
namespace ECMPlugin.Views.Interfaces
{
  public interface IMIDDescriptionsV1
  {
    int MID
    {
      get;
      set;
    }

    string MIDDescription
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace

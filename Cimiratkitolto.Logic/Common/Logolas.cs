/*
 * Exposes the DataRepository layer's shared log4net logger to Logic code.
 */
namespace Cimiratkitolto.Logic.Common
{
  public class Logolas
  {
    public static log4net.ILog Instance { get { return Cimiratkitolto.DataRepository.Common.Logolas.Instance; } }
  }
}

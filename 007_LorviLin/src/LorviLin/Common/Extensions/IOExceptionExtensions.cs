/*
 * Recognizes one specific IOException HResult value, which ExplorerHelper reports as an
 * unreachable network path.
 */
using System.IO;

namespace LorviLin.Common.Extensions
{
  public static class IOExceptionExtensions
  {
    public static bool IsNetworkPathNotFoundError(this IOException exception)
    {
      return exception.HResult == -2147024843;
    }
  }
}

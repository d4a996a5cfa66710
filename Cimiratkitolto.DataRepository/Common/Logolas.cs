/*
 * Holds one log4net logger, fetched once under LogName, and hands it out through Instance.
 */
using log4net;

namespace Cimiratkitolto.DataRepository.Common
{
    public class Logolas
    {
        public const string LogName = "defaultLogger";

        private static readonly ILog log = LogManager.GetLogger(LogName);

        public static ILog Instance => log;
    }
}

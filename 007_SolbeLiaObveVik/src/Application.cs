/*
 * Sends recorded usage data to a server and writes progress to trace output. Any exception from
 * the send is caught and traced, so it does not reach the caller.
 */
namespace SolbeLia.ObveVik
{
    public class Application : Library.Application.ApplicationBase
    {

        // Send usage to the server.
        private async static System.Threading.Tasks.Task SendUsageToServer()
        {
            try
            {
                System.Diagnostics.Trace.WriteLine("Sending usae data...");
                // A false result only skips the success trace. Nothing is logged for it, unlike a
                // thrown exception.
                bool success = await UsageProxy.ObveVik6.UsageRecorder.SendUsageToServer();
                if (success)
                {
                    System.Diagnostics.Trace.WriteLine("Sending usae data succeeded.");
                }
            }
            catch (System.Exception ex)
            {
                System.Diagnostics.Trace.WriteLine("Failed to send usage data: " + ex.Message);
            }
        }

    }
}

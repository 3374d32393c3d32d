/*
 * Turns an object into a JSON string for the HTTP sender.
 */
namespace Cydavio.Telemetry.Client.CSharp.Services
{
  public interface IJsonSerializer
  {
    string Serialize(object obj);
  }
}

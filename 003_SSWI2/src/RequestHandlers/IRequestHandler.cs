using System.Xml;
using SSWI2.Config;
namespace SSWI2.RequestHandlers
{
	/// <summary>
	/// Summary description for IRequestHandler.
	/// </summary>
	public interface IRequestHandler
	{
		string Handle( XmlElement ele, SSWIConfig conf );
	}
}

/*
 * Creates a new Graphic3DService on every call for the service framework.
 */
using SellaVia.Common;

namespace SOLRITO.Windows.Controls.Graphic3D.Services
{
    public class Graphic3DServiceFactory : IServiceFactory
    {
        public IService CreateService()
        {
            return new Graphic3DService();
        }
    }
}

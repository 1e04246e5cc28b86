using System;
using System.Configuration;
using System.Globalization;

namespace DT_WeldevanSucursal
{
    static class Program
    {
        // Sets the service up from Risc.Con and App.config's appSettings (keyed by its property
        // names), starts the tasks that "Tareas" lists, then keeps running until stopped.
        static void Main()
        {
            DT_WeldevanSucursal servicio = new DT_WeldevanSucursal();
            servicio.MObtieneCadenaCon();
            foreach (string clave in ConfigurationManager.AppSettings.AllKeys)
            {
                if (clave == "Tareas")
                    continue;
                System.Reflection.PropertyInfo propiedad = typeof(DT_WeldevanSucursal).GetProperty(clave);
                propiedad.SetValue(servicio, Convert.ChangeType(ConfigurationManager.AppSettings[clave], propiedad.PropertyType, CultureInfo.InvariantCulture));
            }
            foreach (string tarea in ConfigurationManager.AppSettings["Tareas"].Split(','))
                typeof(DT_WeldevanSucursal).GetMethod("IniciaTarea" + tarea.Trim()).Invoke(servicio, null);
            System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
        }
    }
}

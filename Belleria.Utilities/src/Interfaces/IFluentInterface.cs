namespace System.Utilities.Interfaces
{
    /// <summary>
    /// Interfaz base de las interfaces fluidas; no declara miembros
    /// </summary>
    public interface IFluentInterface
    {
    }
}

namespace FileSend.Properties
{
    /// <summary>
    /// The resources of Resources.resx (FileSend.Properties.Resources) are read by name through
    /// SharedFunction.GetObjectResource, so this class carries no members.
    /// </summary>
    internal class Resources
    {
    }
}

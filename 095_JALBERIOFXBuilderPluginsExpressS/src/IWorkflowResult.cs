/*
 * Read-only workflow outcome: an eOperationStatus plus the application name, author, description
 * and Apd file name as strings.
 */
using System;
using JALBERIO.FXBuilder.Plugins.Express.Server;



namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public interface IWorkflowResult
    {
        eOperationStatus Status { get; }
        String ApplicationName { get; }
        String Author { get; }
        String Description { get; }
        String ApdFileName { get; }
    }
}

// Stand-in for the Vault Explorer plug-in start interface (Autodesk.Connectivity.Explorer.Extensibility):
// the interface the host calls on a plug-in's start class at start-up, log-on, log-off and shutdown, and the
// command sites and commands a plug-in hands the host to show. Run raises a command as the host's menu does.
using System;
using System.Collections.Generic;

namespace Autodesk.Connectivity.Explorer.Extensibility
{
    public interface IExplorerExtension
    {
        void OnStartup(IApplication application);
        void OnLogOn(IApplication application);
        void OnLogOff(IApplication application);
        void OnShutdown(IApplication application);
        /// <summary>The places (menus) with the commands the plug-in adds to the host.</summary>
        IEnumerable<CommandSite> CommandSites();
    }

    public class CommandSite
    {
        public CommandSite(string id, string label) { Id = id; Label = label; }
        public string Id { get; }
        public string Label { get; }
        public CommandSiteLocation Location { get; set; }
        public List<CommandItem> Commands { get; } = new List<CommandItem>();
        public void AddCommand(CommandItem command) => Commands.Add(command);
    }

    public class CommandItemEventArgs : EventArgs { }

    public class CommandItem
    {
        public CommandItem(string id, string label) { Id = id; Label = label; }
        public string Id { get; }
        public string Label { get; }
        public event EventHandler<CommandItemEventArgs> Execute;
        /// <summary>What the host does when the user picks the command.</summary>
        public void Run() => Execute?.Invoke(this, new CommandItemEventArgs());
    }
}

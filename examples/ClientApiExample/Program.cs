// Example of the 004 client library: a product registers itself with the Welvidex updater service, then unregisters.
// Usage: dotnet run --project examples/ClientApiExample -- [anchor file]   (default anchor: this program)
using System;
using Welvidex.Updater.ClientApi;

var anchor = args.Length > 0 ? args[0] : Environment.ProcessPath;
var api = new WelvidexUpdaterApi();

var registered = api.Register("ExampleProduct", "Example Product", new FullVersion(1, 0, 0, 1), anchor,
    updateStrategy: UpdateStrategy.MajorMinor);
Console.WriteLine($"Register ExampleProduct 1.0.0.1: {registered}");

var unregistered = api.Unregister("ExampleProduct", new PartialVersion(1, 0, 0));
Console.WriteLine($"Unregister ExampleProduct 1.0.0: {unregistered}");

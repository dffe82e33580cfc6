/// <summary>
/// Passes its argument array unchanged to Program.Main through a private static method.
/// </summary>
internal static class ArrayDispatcher {
    private static void Dispatch(string[] args) {
        Program.Main(args);
    }
}

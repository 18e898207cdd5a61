namespace Fish
{
    internal class Program
    {
        /// <summary>
        /// The main entry point for the application. Initializes and runs the game.
        /// </summary>
        /// <param name="args">Command-line arguments passed to the application.</param>
        private static void Main(string[] args)
        {
            using (var game = new Fish.Game1())
                game.Run();
        }
    }
}

namespace KhmerOCR.Tests
{
    using System;
    using System.IO;

    /// <summary>
    /// Test classes whose tests each get a folder of their own under the temp path, named after
    /// the class and removed with all it holds after the test.
    /// </summary>
    public abstract class TempFolderTests : IDisposable
    {
        protected readonly string dir;

        protected TempFolderTests()
        {
            this.dir = Path.Combine(Path.GetTempPath(), this.GetType().Name + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(this.dir);
        }

        public virtual void Dispose()
        {
            Directory.Delete(this.dir, true);
        }
    }
}

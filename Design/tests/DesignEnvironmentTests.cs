/*
 * Checks that a new DesignEnvironment offers no service: generic GetService gives the type's
 * default (null, or 0 for int), and IServiceProvider gives null for both.
 */
using System;
using Xunit;

namespace Design.Tests
{
    public class DesignEnvironmentTests
    {
        [Fact]
        public void OffersNoServices()
        {
            var environment = new DesignEnvironment();

            Assert.Null(environment.GetService<IFormatProvider>());
            Assert.Equal(0, environment.GetService<int>());
            Assert.Null(((IServiceProvider)environment).GetService(typeof(IFormatProvider)));
            Assert.Null(((IServiceProvider)environment).GetService(typeof(int)));
        }
    }
}

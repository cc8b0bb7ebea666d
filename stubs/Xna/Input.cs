// Stand-in for the XNA Framework 3.1 keyboard input. No keyboard can be had here: GetState returns
// the state last handed to SetState, which only the stand-in has.
using System;

namespace Microsoft.Xna.Framework.Input
{
    public enum Keys
    {
        A, B, C, D, E, F, G, H, I, J, K, L, M, N, O, P, Q, R, S, T, U, V, W, X, Y, Z
    }

    public struct KeyboardState
    {
        private readonly Keys[] _held;

        public KeyboardState(params Keys[] keys) { _held = keys; }

        public bool IsKeyDown(Keys key)
        {
            return _held != null && Array.IndexOf(_held, key) >= 0;
        }
    }

    public static class Keyboard
    {
        private static KeyboardState _state;

        public static KeyboardState GetState() { return _state; }

        public static void SetState(KeyboardState state) { _state = state; }
    }
}

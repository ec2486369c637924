Script de uma subpasta.

#!/bin/bash
# Installs what a new machine lacks (Debian packages): Mono with its ASP.NET FastCGI host, nginx,
# jQuery and PostgreSQL. The .NET SDK is already on the machine.
set -e
apt-get update -qq
DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete mono-fastcgi-server4 nginx-light libjs-jquery postgresql > /dev/null
